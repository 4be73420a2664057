' Shows a modal message box in three variants through the shared Show methods, each of which
' builds the form, sets the text and two button flags, runs ShowDialog and disposes the form. The
' Load handler hides and re-centres buttons from those flags, and the label's Paint handler sizes
' the form to the wrapped text. Each button click stores its DialogResult in the shared
' gRetBeforeClose, traces the message and closes the form. The Show methods read that value after
' the dialog returns.
Imports System.Windows.Forms
Imports Common.Logging

Public Class MsgRao

    Private Shared log As ILog = LogManager.GetLogger(GetType(MsgRao))
    Private m_TextMsg As String
    ''' <summary>
    ''' A button shows only when its flag is exactly 1; any other value hides it. Both flags default
    ''' to 1, so a form built directly shows all three buttons.
    ''' </summary>
    Private m_BtAnnul As Integer = 1
    Private m_BtNon As Integer = 1

    Property TextMsg() As String
        Get
            TextMsg = m_TextMsg
        End Get
        Set(ByVal value As String)
            m_TextMsg = value
        End Set
    End Property

    Property AsBtAnnul() As Integer
        Get
            AsBtAnnul = m_BtAnnul
        End Get
        Set(ByVal value As Integer)
            m_BtAnnul = value
        End Set
    End Property

    Property AsBtNon() As Integer
        Get
            AsBtNon = m_BtNon
        End Get
        Set(ByVal value As Integer)
            m_BtNon = value
        End Set
    End Property

    Private Sub BtOui_Click(sender As Object, e As EventArgs) Handles BtOui.Click
        gRetBeforeClose = DialogResult.Yes
        ' CRLF and lone CR are removed so the traced message stays on one line.
        WriteTrace(TextMsg.Replace(vbCr + vbLf, "").Replace(vbCr, "") & " => Oui")
        Me.Close()
    End Sub

    Private Sub BtNon_Click(sender As Object, e As EventArgs) Handles BtNon.Click
        gRetBeforeClose = DialogResult.No
        WriteTrace(TextMsg.Replace(vbCr + vbLf, "").Replace(vbCr, "") & " => Non")
        Me.Close()
    End Sub

    Private Sub BtAnnuler_Click(sender As Object, e As EventArgs) Handles BtAnnuler.Click
        gRetBeforeClose = DialogResult.Cancel
        WriteTrace(TextMsg.Replace(vbCr + vbLf, "").Replace(vbCr, "") & " => Annuler")
        Me.Close()
    End Sub

    Private Sub MsgRao_Load(sender As Object, e As EventArgs) Handles Me.Load
        LbMsg.Text = m_TextMsg

        If m_BtAnnul = 1 Then
            BtAnnuler.Visible = True
        Else
            BtAnnuler.Visible = False
            BtOui.Left = (Me.Size.Width / 2) - BtOui.Size.Width - 4
            BtNon.Left = (Me.Size.Width / 2) + 4
        End If

        If m_BtNon = 1 Then
            BtNon.Visible = True
        Else
            BtNon.Visible = False
            BtOui.Text = "Ok"
            Dim pt As Point = BtOui.Location
            ' Centres the lone Ok button. For example, a form width of 300 and a button width of
            ' 75 give (300-75)/2 = 112.5, which becomes 112 when rounded to even.
            pt.X = (Me.Size.Width - BtOui.Size.Width) / 2
            BtOui.Location = pt

        End If
    End Sub

    Private Sub MsgRao_Closed(sender As Object, e As EventArgs) Handles Me.Closed
    End Sub

    Private Sub LbMsg_Paint(ByVal sender As Object, _
     ByVal e As System.Windows.Forms.PaintEventArgs) Handles LbMsg.Paint

        Dim varSize As SizeF
        varSize = e.Graphics.MeasureString(m_TextMsg, LbMsg.Font, LbMsg.Width)
        LbMsg.Height = varSize.Height
        ' The form height follows the measured wrapped text. For example, 40 px of text gives a
        ' 130 px form with the buttons at Top 62.
        Me.Height = varSize.Height + 90
        BtOui.Top = Me.Height - 68
        BtNon.Top = Me.Height - 68
        BtAnnuler.Top = Me.Height - 68

    End Sub

    Shared Sub ShowOk(ByVal pMsg As String)
        Dim var As New MsgRao
        var.TextMsg = pMsg
        var.AsBtAnnul = 0
        var.AsBtNon = 0
        var.ShowDialog()
        var.Dispose()
    End Sub

    Shared Function ShowOuiNon(ByVal pMsg As String) As Boolean
        Dim var As New MsgRao
        var.TextMsg = pMsg
        var.AsBtAnnul = 0
        var.AsBtNon = 1
        ' This preset makes closing the window without clicking a button count as No. The 6 below
        ' is DialogResult.Yes.
        gRetBeforeClose = DialogResult.No
        var.ShowDialog()
        var.Dispose()
        If gRetBeforeClose = 6 Then
            ShowOuiNon = True
        Else
            ShowOuiNon = False
        End If
    End Function

    Shared Function ShowOuiNonAnnuler(ByVal pMsg As String) As MsgBoxResult
        Dim var As New MsgRao
        var.TextMsg = pMsg
        var.AsBtAnnul = 1
        var.AsBtNon = 1
        gRetBeforeClose = DialogResult.Cancel
        var.ShowDialog()
        var.Dispose()
        ' Cancel is preset above so that closing without a click returns it. Yes, No and Cancel
        ' have the same numeric values in DialogResult and MsgBoxResult, so the value converts
        ' directly.
        ShowOuiNonAnnuler = gRetBeforeClose
    End Function

End Class
