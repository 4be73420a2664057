' Closing this form only hides it, so the same instance can be shown again.
Imports System.ComponentModel
Imports Common.Logging
Public Class FenBuffer

    Private Shared log As ILog = LogManager.GetLogger(GetType(FenBuffer))

    Private Sub FenBuffer_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Me.Hide()
        ' Cancelling the close keeps the form from being closed.
        e.Cancel = True
    End Sub
End Class
