' LigneRao is a user control that shows one question and answer row of a list and reports user
' actions back to its owning ListeRao. The constructor stores the row's data. Load fills the two
' labels, grows the height for multi-line answers and colours the text by state. Clicks go to the
' list. Double-clicks either switch from the view tab to the edit tab through shared globals or
' open the menu editor directly. A right-click opens the list's shared context menu for this row.
' Hovering measures the question once and then shows or hides the shared tooltip.
Option Explicit On
Option Infer Off

Imports Common.Logging
Imports Authentic.Utile

Public Class LigneRao
    Implements ILigneRao

    Private Shared log As ILog = LogManager.GetLogger(GetType(LigneRao))

    ''' <summary>
    ''' Three-state cache for the tooltip decision. Inconnu means the question has not been measured
    ''' yet; the first hover replaces it with Oui or Non for good.
    ''' </summary>
    Private Enum E_InfobulleNecessaire
        Inconnu = 0
        Oui = 1
        Non = 2
    End Enum

#Region "Attributs"
    Private cListeRao As ListeRao
    Private cPartieParent As LignePartieRao
    Private cIndexParent As LigneIndexRao
    Private cQuestion As String
    Private cReponse As String
    Private cFlag As Boolean
    ''' <summary>
    ''' Not a constructor parameter, so a new row is never imported until the Import setter is used.
    ''' </summary>
    Private cImport As Boolean = False
    Private cAuto As Boolean
    Private cNumIdx As Integer
    Private cPosMenu As Integer
    Private cNomMenu As String
    ''' <summary>
    ''' Measured pixel width of the question text. It is set only when the decision is Oui and is
    ''' passed to the tooltip as its width.
    ''' </summary>
    Private cSizeInfobulle As Integer
    Private cInfobulleNecessaire As E_InfobulleNecessaire
#End Region

#Region "Proprietes"
    Public ReadOnly Property PartieParent() As LignePartieRao
        Get
            Return cPartieParent
        End Get
    End Property

    Public ReadOnly Property IndexParent() As LigneIndexRao
        Get
            Return cIndexParent
        End Get
    End Property

    Public ReadOnly Property Question() As String
        Get
            Return cQuestion
        End Get
    End Property

    Public ReadOnly Property Reponse() As String
        Get
            Return cReponse
        End Get
    End Property

    Public ReadOnly Property NomMenu() As String
        Get
            Return cNomMenu
        End Get
    End Property

    Public ReadOnly Property NumIdx() As Integer
        Get
            Return cNumIdx
        End Get
    End Property

    Public ReadOnly Property PosMenu() As Integer
        Get
            Return cPosMenu
        End Get
    End Property

    Public ReadOnly Property IsAuto() As Boolean Implements ILigneRao.IsAuto
        Get
            Return cAuto
        End Get
    End Property

    Public ReadOnly Property IsFlag() As Boolean Implements ILigneRao.IsFlag
        Get
            Return cFlag
        End Get
    End Property

    Public Property Flag() As Boolean
        Get
            Return cFlag
        End Get
        Set(ByVal value As Boolean)
            ' Recolours the answer at once: the flag colour when set, the plain colour when
            ' cleared. IsAuto and Import are not consulted here.
            cFlag = value
            If cFlag Then
                lblReponse.ForeColor = ModNewRao.KCouleurReponseFlag
            Else
                lblReponse.ForeColor = ModNewRao.KCouleurReponse
            End If
        End Set
    End Property

    Public Property Import() As Boolean
        Get
            Return cImport
        End Get
        Set(ByVal value As Boolean)
            ' Same pattern as Flag: the import colour when set, the plain colour when cleared,
            ' whatever the flag state.
            cImport = value
            If cImport Then
                lblReponse.ForeColor = ModNewRao.KCouleurReponseImport
            Else
                lblReponse.ForeColor = ModNewRao.KCouleurReponse
            End If
        End Set
    End Property

#End Region

#Region "Constructeur"
    Public Sub New(ByVal pListeRao As ListeRao, ByVal pPartieParent As LignePartieRao, ByVal pIndexParent As LigneIndexRao, ByVal pQuestion As String,
                   ByVal pReponse As String, ByVal pFlag As Boolean, ByVal pAuto As Boolean, ByVal pNumIdx As Integer, ByVal pPosMenu As Integer, ByVal pNomMenu As String)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        cListeRao = pListeRao
        cPartieParent = pPartieParent
        cIndexParent = pIndexParent
        cQuestion = pQuestion
        cReponse = pReponse
        cFlag = pFlag
        cAuto = pAuto
        cNomMenu = pNomMenu
        cPosMenu = pPosMenu
        cNumIdx = pNumIdx
        ' Measuring is deferred to the first hover rather than done here.
        cInfobulleNecessaire = E_InfobulleNecessaire.Inconnu

        ' At a 125 display scale the answer label moves 3 px down and the row grows 6 px, so the
        ' text still fits.
        If gEchelleDpi = 125 Then
            lblReponse.Location = New Point(lblReponse.Location.X, lblReponse.Location.Y + 3)
            Me.Size = New Size(Me.Size.Width, Me.Size.Height + 6)
        End If
    End Sub
#End Region

#Region "Methodes privees"
    Private Sub LigneRao_Click(sender As Object, e As EventArgs) Handles lblQuestion.Click, lblReponse.Click
        ' Both labels share this handler and pass the row itself to the list.
        cListeRao.RaiseLigneRaoClick(Me)
    End Sub

    Private Sub LigneRao_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblQuestion.Text = cQuestion
        lblReponse.Text = cReponse

        ' Counts the CRLF-separated parts minus two. For example, "a" CRLF "b" CRLF "c" gives 3
        ' parts, so one extra line and 15 px more height. One or two lines give -1 or 0, so no
        ' growth.
        Dim iNumLignes As Integer = cReponse.Split(New String() {vbCrLf}, StringSplitOptions.None).Length - 2

        If iNumLignes > 0 Then
            Me.Height = Me.Height + (iNumLignes * 15)
        End If

        ' Colour priority is auto, then flag, then import, then plain. Auto answers also switch to
        ' italic Verdana 10.
        If IsAuto Then
            lblQuestion.ForeColor = ModNewRao.KCouleurQuestionAuto
            lblReponse.Font = New System.Drawing.Font("Verdana", 10, FontStyle.Italic)
            lblReponse.ForeColor = ModNewRao.KCouleurReponse
        Else
            lblQuestion.ForeColor = ModNewRao.KCouleurQuestion
            If cFlag Then
                lblReponse.ForeColor = ModNewRao.KCouleurReponseFlag
            Else
                If cImport Then
                    lblReponse.ForeColor = ModNewRao.KCouleurReponseImport
                Else
                    lblReponse.ForeColor = ModNewRao.KCouleurReponse
                End If
            End If
        End If
    End Sub

    Private Sub lblQuestion_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lblQuestion.MouseDoubleClick, lblReponse.MouseDoubleClick
        ' Climbs two Parent levels from the clicked label to reach the row. This relies on each
        ' label sitting two containers deep inside the control.
        Dim iLigneRao As LigneRao = CType(CType(CType(sender, Object).Parent, Object).Parent, LigneRao)

        ' When gIsAuthenticDoc is 0, double-click and right-click do nothing.
        If gIsAuthenticDoc = 0 Then
            Exit Sub
        End If

        If ModMain.gwNewRao.OngletRaoVisu1.Visible Then ' Click pour modif rao (forcer affichage menu en modification)
            ' A pending control, gIsCtrlToDo = 1, blocks the switch to editing. The message
            ' gMsgTypeBad is traced and then shown in a modal dialog.
            If gIsCtrlToDo = 1 Then
                Dim iFenMajRao As New FenMajRao
                iFenMajRao.TextMsg = gMsgTypeBad
                WriteTrace(iFenMajRao.TextMsg)
                iFenMajRao.ShowDialog()
                iFenMajRao.Dispose()
            Else
                ' The row's partie number, menu name, position and index number are written to the
                ' globals before the tabs swap and Charger(True) runs.
                gNewForceModifierMenu = 1
                gNewForceModifierMenuNumPartie = iLigneRao.PartieParent.NumPartie
                gNewForceModifierMenuNomMenu = iLigneRao.NomMenu
                gNewForceModifierMenuPosMenu = iLigneRao.PosMenu
                gNewForceModifierMenuNumIdx = iLigneRao.NumIdx
                ModMain.gwNewRao.OngletRaoVisu1.Visible = False
                ModMain.gwNewRao.OngletRaoModif1.Visible = True
                ModMain.gwNewRao.OngletRaoModif1.Charger(True) ' Besoin juste des menus
            End If
        Else ' Double click pour modifier ligne rao
            ' In the edit tab, auto rows are ignored. Other rows open the menu editor with their
            ' own location values.
            If iLigneRao.IsAuto = False Then
                ModMain.gwNewRao.OngletRaoModif1.ModifierMenu(iLigneRao.PartieParent.NumPartie, iLigneRao.IndexParent, iLigneRao.NomMenu, iLigneRao.PosMenu, iLigneRao.NumIdx)
            End If
        End If
    End Sub

    Private Sub lblQuestion_Mousedown(sender As Object, e As MouseEventArgs) Handles lblQuestion.MouseDown, lblReponse.MouseDown
        If gIsAuthenticDoc = 0 Then
            Exit Sub
        End If

        ' A left button does nothing here; only the right button is handled.
        If e.Button = Windows.Forms.MouseButtons.Left Then
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            ' The menu opens at the cursor's screen position. Tag is then set to this row, so the
            ' menu's handlers can tell which row was clicked.
            cListeRao.ContextMenuMenu.Show(CType(sender, Label).PointToScreen(e.Location))
            cListeRao.ContextMenuMenu.Tag = Me
        End If
    End Sub

    Private Sub LigneRao_MouseHover(sender As Object, e As EventArgs) Handles lblQuestion.MouseHover, lblReponse.MouseHover
        If cInfobulleNecessaire = E_InfobulleNecessaire.Inconnu Then
            Dim graph As Graphics
            Dim font As System.Drawing.Font

            graph = Me.CreateGraphics
            font = New System.Drawing.Font("VERDANA", 9, FontStyle.Regular)

            ' Measured with Verdana 9 whatever font the label uses. For example, 412 px of text on
            ' a 380 px wide row gives Oui with a tooltip width of 412.
            Dim taille_chaine As SizeF = graph.MeasureString(lblQuestion.Text, font)
            font.Dispose()
            graph.Dispose()

            If taille_chaine.ToSize().Width > Me.Width Then
                cInfobulleNecessaire = E_InfobulleNecessaire.Oui
                cSizeInfobulle = taille_chaine.ToSize().Width

            Else
                cInfobulleNecessaire = E_InfobulleNecessaire.Non
            End If
        End If

        ' Runs on every hover. The shared tooltip is shown only for rows whose question overflows
        ' and is hidden otherwise.
        If cInfobulleNecessaire = E_InfobulleNecessaire.Oui Then
            gwInfobulle.Afficher(lblQuestion, lblQuestion.Text, cSizeInfobulle)
        Else
            gwInfobulle.Masquer()
        End If
    End Sub
#End Region

#Region "Methodes publiques"
    ''' <summary>
    ''' Highlights the row with a green gradient, white text and the selected bullet. Deselectionner
    ''' reverses each of these changes.
    ''' </summary>
    Public Sub Selectionner()
        Me.pnlDegrade.BackColor = Color.Transparent
        Me.pnlDegrade.BackgroundImage = My.Resources.DegradeVert
        Me.lblQuestion.ForeColor = Color.White
        Me.lblReponse.ForeColor = Color.White
        Me.pbPuce.Image = My.Resources.RaoPuceDroiteSelection
    End Sub

    Public Sub Deselectionner()
        Me.pnlDegrade.BackColor = Color.White
        Me.pnlDegrade.BackgroundImage = Nothing
        ' The question colour again depends only on IsAuto.
        If Me.IsAuto Then
            Me.lblQuestion.ForeColor = ModNewRao.KCouleurQuestionAuto
        Else
            Me.lblQuestion.ForeColor = ModNewRao.KCouleurQuestion
        End If
        ' Applies the same answer colour priority as Load, since auto rows skip the flag and
        ' import colours.
        If Me.IsFlag AndAlso Not Me.IsAuto Then
            Me.lblReponse.ForeColor = ModNewRao.KCouleurReponseFlag
        ElseIf Me.Import AndAlso Not Me.IsAuto Then
            Me.lblReponse.ForeColor = ModNewRao.KCouleurReponseImport
        Else
            Me.lblReponse.ForeColor = ModNewRao.KCouleurReponse
        End If
        Me.pbPuce.Image = My.Resources.RaoPuceDroite
    End Sub

    Public Sub ClearControl() Implements ILigneRao.ClearControl
        ' Disposes each child control and then the row itself.
        For Each Control As Control In Me.Controls
            Control.Dispose()
        Next
        MyBase.Dispose()
    End Sub
#End Region

End Class
