''' <summary>
''' Shows itself modally, its top-left placed the picture's size plus 40 pixels in from the
''' bottom-right of the screen containing (0,0).
''' </summary>
Public Class bouboule
    Public Sub affiche()
        Dim leEcran As Rectangle
        leEcran = System.Windows.Forms.Screen.GetBounds(New Point(0, 0))
        Me.Location = New Point(leEcran.Width - Me.PictureBox1.Width - 40, leEcran.Height - Me.PictureBox1.Height - 40)
        Me.ShowDialog()
    End Sub
End Class
