' Represents one index entry inside a part of the list as a row control that remembers its parent
' part, its index number and the name, position and type values of its menu. Clicking the index
' label jumps to that index in the document, and a right-click opens the list's shared index
' context menu for this row. Child menu rows are kept in a list, and removing one also takes it
' off the list's panel. ClearControl disposes the row's child controls and then the row itself.
Imports Common.Logging

Public Class LigneIndexRao
    Implements ILigneRao

    ''' <summary>
    ''' Class-wide logger shared by every index row.
    ''' </summary>
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(LigneIndexRao))

    Private cListeRao As ListeRao
    Public cPartieParent As LignePartieRao
    ''' <summary>
    ''' Child menu rows attached to this index, filled through AjouterMenu.
    ''' </summary>
    Private cListeMenus As ArrayList
    Private cMasquee As Boolean
    Private cNomIndex As String
    Private cNumIdx As Integer
    Private cPosMenu As Integer
    Private cNomMenu As String
    Private cPosHistMenu As Integer
    Private cMenuTypeIdx As Integer
    Private cMenuSTypeIdx As Integer

#Region "Propriétés"
    Public ReadOnly Property PartieParent() As LignePartieRao
        Get
            Return cPartieParent
        End Get
    End Property

    Public ReadOnly Property ListeMenus() As ArrayList
        Get
            Return cListeMenus
        End Get
    End Property

    Public ReadOnly Property IsMasquee() As Boolean
        Get
            Return cMasquee
        End Get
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

    Public ReadOnly Property NumIdx() As Integer
        Get
            Return cNumIdx
        End Get
    End Property

    Public ReadOnly Property NomIndex() As String
        Get
            Return cNomIndex
        End Get
    End Property

    Public ReadOnly Property NomMenu() As String
        Get
            Return cNomMenu
        End Get
    End Property

    Public ReadOnly Property PosMenu() As Integer
        Get
            Return cPosMenu
        End Get
    End Property

    Public ReadOnly Property PosHistMenu() As Integer
        Get
            Return cPosHistMenu
        End Get
    End Property

    Public ReadOnly Property MenuTypeIdx() As Integer
        Get
            Return cMenuTypeIdx
        End Get
    End Property

    Public ReadOnly Property MenuSTypeIdx() As Integer
        Get
            Return cMenuSTypeIdx
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The parameter pPosHitMenu is stored as the history menu position.
    ''' </summary>
    Public Sub New(ByVal pListeRao As ListeRao, ByVal pPartieParent As LignePartieRao, ByVal pNomIndex As String, ByVal pNumIdx As Integer, _
                   ByVal pPosMenu As Integer, ByVal pNomMenu As String, ByVal pPosHitMenu As Integer, ByVal pMenuTypeIdx As Integer, _
                   ByVal pMenuSTypeIdx As Integer)
        MyBase.New()

        Me.InitializeComponent()

        Me.cListeRao = pListeRao
        Me.cPartieParent = pPartieParent
        Me.cNomIndex = pNomIndex
        Me.cNumIdx = pNumIdx
        Me.cPosMenu = pPosMenu
        Me.cNomMenu = pNomMenu
        Me.cPosHistMenu = pPosHitMenu
        Me.cMenuTypeIdx = pMenuTypeIdx
        Me.cMenuSTypeIdx = pMenuSTypeIdx
        ' The number label shows the index number as text, for example 3 becomes "3".
        Me.lblNumIdx.Text = CStr(pNumIdx)
        Me.cMasquee = False

        Me.cListeMenus = New ArrayList

    End Sub


    Private Sub LigneIndexRao_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblIndex.Click
        ' Every "INDEXA" in the menu name is changed to "INDEXE" before the jump, so "XINDEXA"
        ' becomes "XINDEXE", and a name without "INDEXA" is passed unchanged.
        ModNewRao.GotoInDoc(Me.cNomMenu.Replace("INDEXA", "INDEXE"), Me.NumIdx)
    End Sub

    Private Sub LigneRao_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lblIndex.ForeColor = ModNewRao.KCouleurQuestion
        ' The label text and colour are applied at load time rather than in the constructor.
        Me.lblIndex.Text = Me.cNomIndex
    End Sub

    Public Sub AjouterMenu(ByVal pMenu As LigneRao)
        Me.cListeMenus.Add(pMenu)
    End Sub

    Public Sub SupprimerMenu(ByVal pMenu As LigneRao)
        Me.cListeMenus.Remove(pMenu)
        ' The row is also removed from the list's panel, because taking it off this list alone
        ' would leave it on screen.
        Me.cListeRao.pnlRao.Controls.Remove(pMenu)
    End Sub

    Private Sub lblIndex_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblIndex.MouseDown

        ' Only a right-click does anything here, and a left-click is ignored.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            Me.cListeRao.ContextMenuIndexe.Show(CType(sender, System.Windows.Forms.Label).PointToScreen(e.Location))

            ' The menu is shared by all index rows, so its Tag records which row it was opened
            ' from.
            Me.cListeRao.ContextMenuIndexe.Tag = Me
        End If
    End Sub

    Public Sub ClearControl() Implements ILigneRao.ClearControl
        For Each ctrl As Control In Me.Controls
            ctrl.Dispose()
        Next
        MyBase.Dispose()
    End Sub
End Class
