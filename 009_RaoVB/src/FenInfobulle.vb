' Shows a small topmost pop-up with a text beside a given control, without taking the focus from
' the active window, and hides it again. Afficher stores the control and the text. It computes the
' size and position from the control's location, converted into the client coordinates of
' gwNewRao.PictureBox1. It then restarts TimerInfobulle and shows the window. Masquer hides the
' window and stops the timer; it runs on a timer tick or when the mouse leaves the label,
' whichever comes first.
Imports Common.Logging

Public Class FenInfobulle

    '=== Déclaration des variables ==================================================================================================================================================
    Private Shared log As ILog = LogManager.GetLogger(GetType(FenInfobulle))

    '= Champs publics ===============================================================================================================================================================
    Public controle As Control
    Public texte As String
    '= Surchages (Overrides) ========================================================================================================================================================
    ' overrides permettant de ne pas prendre le focus
    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

    ' maintient la fenêtre au premier plan
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Const WS_EX_TOPMOST As Integer = &H8
            Dim cp As CreateParams = MyBase.CreateParams
            ' OR-ing keeps the extended styles set by the base class and only adds the topmost
            ' flag.
            cp.ExStyle = cp.ExStyle Or WS_EX_TOPMOST
            Return cp
        End Get
    End Property

    '=== Evenements =================================================================================================================================================================
    Private Sub FenInfobulle_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Choix des couleurs
        lblText.ForeColor = KCouleurQuestion

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles TimerInfobulle.Tick
        '-- Masque la fenêtre après 3 sec -------------------------------------------------------------------------------------------------------------------------------------
        Masquer()
    End Sub

    '=== Méthodes ===================================================================================================================================================================
    '-- Affiche la fenêtre du message d'erreur --------------------------------------------------------------------------------------------------------------------------------
    Public Sub Afficher(pControle As Control, pTexte As String, pWidth As Integer)

        Me.controle = pControle
        Me.texte = pTexte

        Dim PositionConverti As Point
        ' The control's Location is relative to its parent, so it is turned into screen
        ' coordinates first, then into PictureBox1 client coordinates; the result is used
        ' unchanged as this window's Location.
        PositionConverti = gwNewRao.PictureBox1.PointToClient(controle.Parent.PointToScreen(controle.Location))

        ' Offsets depend on the platform and the scaling: for a converted point (100, 40) and
        ' pWidth 150, Windows 10 gives 152x20 at (98, 70); otherwise 125 DPI gives 152x24 at (109,
        ' 75), and any other scaling gives 152x20 at (108, 70).
        If IsWindows10() Then
            Me.Size = New Size(pWidth + 2, 20)
            Me.Location = New Point(PositionConverti.X - 2, PositionConverti.Y + 30)
        Else
            If gEchelleDpi = 125 Then
                Me.Size = New Size(pWidth + 2, 24)
                Me.Location = New Point(PositionConverti.X + 9, PositionConverti.Y + 35)
            Else
                Me.Size = New Size(pWidth + 2, 20)
                Me.Location = New Point(PositionConverti.X + 8, PositionConverti.Y + 30)
            End If
        End If

        lblText.Text = texte

        'Start du timer
        TimerInfobulle.Stop()
        TimerInfobulle.Start()

        Me.Show()

    End Sub

    '-- Masque la fenêtre du message d'erreur --------------------------------------------------------------------------------------------------------------------------------
    Public Sub Masquer()
        Me.Hide()
        TimerInfobulle.Stop()
    End Sub

    Private Sub lblText_MouseLeave(sender As Object, e As EventArgs) Handles lblText.MouseLeave
        Masquer()
    End Sub
End Class
