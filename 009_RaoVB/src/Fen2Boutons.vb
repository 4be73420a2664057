' Shows a message with two buttons and reports which one was clicked through returnValue. The
' caller builds the form with the message and button captions, shows it, and reads returnValue
' after it closes. When the label repaints, the label and the form are resized to fit the wrapped
' text.
Imports Authentic.Windows.Forms
Imports Common.Logging
Public Class Fen2Boutons
	Private Shared log As ILog = LogManager.GetLogger(GetType(Fen2Boutons))
	''' <summary>
	''' Stays 0, the Integer default, unless a button is clicked; closing the form any other way
	''' leaves 0.
	''' </summary>
	Public returnValue As Integer

    Public Property TexteMessage As String
        Get
            Return Me.lblMessage.Text
        End Get
        Set(value As String)
            Me.lblMessage.Text = value
        End Set
    End Property

	Public Property TexteBouton1 As String
		Get
			Return Me.Btn1.Text
		End Get
		Set(value As String)
			Me.Btn1.Text = value
		End Set
	End Property

	Public Property TexteBouton2 As String
		Get
			Return Me.Btn2.Text
		End Get
		Set(value As String)
			Me.Btn2.Text = value
		End Set
	End Property

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' InitializeComponent must run before the properties are set, because they write straight into
    ''' the label and buttons it creates.
    ''' </summary>
    Public Sub New(ByVal pTexteMessage As String, ByVal pTexteBouton1 As String, ByVal pTexteBouton2 As String)
        Me.InitializeComponent()
        ModTrace.WriteTrace("Fen2Boutons : " + pTexteMessage)
        Me.TexteMessage = pTexteMessage
        Me.TexteBouton1 = pTexteBouton1
        Me.TexteBouton2 = pTexteBouton2
    End Sub
	Private Sub MsgRao_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub LbMsg_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblMessage.Paint
        ' The text is measured wrapped at the label's width, so height grows with the line count;
        ' for example, text measured at 40 pixels gives a 40-pixel label and a 130-pixel form.
        Dim s As SizeF = e.Graphics.MeasureString(Me.lblMessage.Text, Me.lblMessage.Font, Me.lblMessage.Width)
        Me.lblMessage.Height = CInt(s.Height)
        Me.Height = CInt(s.Height + 90)
    End Sub

    Private Sub Btn2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn2.Click
        ModTrace.WriteTrace("=> " + Me.Btn2.Text)
        ' Set before Close so the caller can read the choice once the form has closed.
        returnValue = 2
        Me.Close()
    End Sub

    Private Sub Btn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn1.Click
        ModTrace.WriteTrace("=> " + Me.Btn1.Text)
        returnValue = 1
        Me.Close()
    End Sub
End Class
