''' <summary>
''' Fenêtre d'attente : un message et une barre de progression, affichée sans bloquer le
''' traitement qui la fait avancer (gRaoTermo).
''' </summary>
Public Class FormTermo
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As New System.Windows.Forms.Label With {.Location = New Point(12, 12), .Size = New Size(336, 20)}
    Friend WithEvents ProgressBar1 As New System.Windows.Forms.ProgressBar With {.Location = New Point(12, 40), .Size = New Size(336, 20)}

    Public Sub New()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ClientSize = New Size(360, 72)
        Me.TopMost = True
        Me.ShowInTaskbar = False
        Me.Text = "AUTHENTIC"
        Me.Controls.Add(Label1)
        Me.Controls.Add(ProgressBar1)
    End Sub

    ''' <summary>Affiche la fenêtre avec le message et la redessine tout de suite.</summary>
    Public Sub ShowMe(ByVal pMessage As String)
        Label1.Text = pMessage
        Me.Show()
        Me.Refresh()
    End Sub

    Public Sub HideMe()
        Me.Hide()
    End Sub

End Class
