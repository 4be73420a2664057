''' <summary>
''' Modal-style error popup: the form opens at a short height that shows only the message, the
''' details button switches between that and a taller height that reveals the detail text, and OK
''' closes the form.
''' </summary>
Public Class PopMsg
    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
    End Sub
    Public Sub New(ByVal ErrMsg As String, ByVal ErrDetail As String)
        ' Runs the designer constructor first so InitializeComponent has created LbMsg and
        ' TbDetails before they are filled.
        Me.New()
        Me.Height = 160
        LbMsg.Text = ErrMsg
        TbDetails.Text = ErrDetail
    End Sub

    Private Sub PopMsg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub BtDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtDetails.Click
        ' The test matches exactly 160, so a form at any other height, such as one resized by the
        ' user, snaps back to 160 on the first click.
        If Me.Height = 160 Then
            Me.Height = 400
        Else
            Me.Height = 160
        End If
    End Sub

    Private Sub BtOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOk.Click
        Me.Close()
    End Sub
End Class
