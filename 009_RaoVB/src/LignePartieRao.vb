' Represents a part header row that can be collapsed or expanded and that keeps the menu and index
' rows belonging to that part. Setting IsMasquee stores the state and redraws the button image and
' label colours to match. Clicking the button or the label flips that state and then asks the
' owning list to redisplay itself. Rows removed from the part are also taken off the list's panel.
' ClearControl disposes the children and then the row.
Imports Common.Logging

Public Class LignePartieRao
    Implements ILigneRao

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(LignePartieRao))

    Private cNomPartie As String
    Private cNumPartie As Integer
    Private cListeRao As ListeRao

    ''' <summary>
    ''' Holds both menu rows and index rows, so its items may be of either type.
    ''' </summary>
    Private cListeMenus As ArrayList
    Private cMasquee As Boolean

#Region "Propriétés"
    Public ReadOnly Property NumPartie() As Integer
        Get
            Return cNumPartie
        End Get
    End Property

    Public ReadOnly Property NomPartie() As String
        Get
            Return cNomPartie
        End Get
    End Property

    Public ReadOnly Property ListeMenus() As ArrayList
        Get
            Return cListeMenus
        End Get
    End Property

    ''' <summary>
    ''' The setter redraws the header every time, even when the value does not change: a plus image
    ''' when hidden and a minus image when shown.
    ''' </summary>
    Public Property IsMasquee() As Boolean
        Get
            Return cMasquee
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                cMasquee = True
                Me.AfficherPlus()
            Else
                cMasquee = False
                Me.AfficherMoins()
            End If

        End Set
    End Property

    Public ReadOnly Property IsAuto() As Boolean Implements ILigneRao.IsAuto
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsFlag() As Boolean Implements ILigneRao.IsFlag
        Get
            Return False
        End Get
    End Property

#End Region

    Public Sub New(ByVal pListeParent As ListeRao, ByVal pNomPartie As String, ByVal pNumPartie As Integer)
        MyBase.New()

        Me.InitializeComponent()

        Me.cListeRao = pListeParent
        Me.cNomPartie = pNomPartie
        Me.cNumPartie = pNumPartie
        Me.cMasquee = False

        Me.cListeMenus = New ArrayList
    End Sub

    Public Sub AjouterMenu(ByVal pMenu As LigneRao)
        Me.cListeMenus.Add(pMenu)
    End Sub

    Public Sub SupprimerMenu(ByVal pMenu As LigneRao)
        Me.cListeMenus.Remove(pMenu)
        Me.cListeRao.pnlRao.Controls.Remove(pMenu)
    End Sub

    ''' <summary>
    ''' Index rows go into the same list as menu rows.
    ''' </summary>
    Public Sub AjouterIndex(ByVal pIndex As LigneIndexRao)
        Me.cListeMenus.Add(pIndex)
    End Sub

    Public Sub SupprimerIndex(ByVal pIndex As LigneIndexRao)
        Me.cListeMenus.Remove(pIndex)
        ' The row is also taken off the panel so that it no longer appears on screen.
        Me.cListeRao.pnlRao.Controls.Remove(pIndex)
    End Sub

    Private Sub LigneRao_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.lblPartie.Text = Me.cNomPartie

        ' The look is applied again at load time, so a state set before the control loads is shown
        ' correctly.
        If Me.IsMasquee Then
            Me.AfficherPlus()
        Else
            Me.AfficherMoins()
        End If

    End Sub

    Private Sub btnPlusMoins_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlusMoins.Click, lblPartie.Click

        If Me.cMasquee Then
            Me.IsMasquee = False
        Else
            Me.IsMasquee = True
        End If

        ' The toggle only changes this header, so the list is redrawn to show or hide the rows of
        ' the part.
        Me.cListeRao.Rafficher()


    End Sub

    Private Sub AfficherPlus()

        Me.btnPlusMoins.Image = My.Resources.RAOpucePlus
        Me.lblPartie.BackColor = ModNewRao.KCouleurFondPartiePlus
        Me.lblPartie.ForeColor = ModNewRao.KCouleurFontPartiePlus

    End Sub

    Private Sub AfficherMoins()

        Me.btnPlusMoins.Image = My.Resources.RAOpuceMoins
        ' A shown part has a transparent label background, while a hidden part uses the plus
        ' background colour.
        Me.lblPartie.BackColor = Color.Transparent
        Me.lblPartie.ForeColor = ModNewRao.KCouleurFontPartieMoins

    End Sub

    Public Sub ClearControl() Implements ILigneRao.ClearControl

        For Each ctrl As Control In Me.Controls
            ctrl.Dispose()
        Next


        MyBase.Dispose()
    End Sub
End Class
