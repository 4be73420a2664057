Imports Common.Logging

''' <summary>
''' Progress window of long steps (transfer, save, closing, product generation): ShowMe shows it with
''' its message and an empty bar, the callers move ProgressBar1 (0 to 100) and HideMe hides it.
''' </summary>
Public Class FormTermo

    Private Shared log As ILog = LogManager.GetLogger(GetType(FormTermo))

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Restarts the bar at 0 and paints the window at once, since the callers keep the UI thread
    ''' busy until HideMe.
    ''' </summary>
    Public Sub ShowMe(ByVal pMessage As String)
        LbMessage.Text = pMessage
        ProgressBar1.Value = 0
        Me.Show()
        Me.BringToFront()
        Me.Refresh()
    End Sub

    Public Sub HideMe()
        Me.Hide()
    End Sub

End Class
