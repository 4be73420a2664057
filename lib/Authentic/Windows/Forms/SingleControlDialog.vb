Namespace Authentic.Windows.Forms

    ''' <summary>Une fenêtre qui ne contient qu'un contrôle de type T, créé avec elle.</summary>
    Public Class SingleControlDialog(Of T As {System.Windows.Forms.Control, New})
        Inherits System.Windows.Forms.Form

        Public Sub New(ByVal pDock As System.Windows.Forms.DockStyle)
            Control = New T()
            Control.Dock = pDock
            Text = Control.Text
            Controls.Add(Control)
        End Sub

        Public ReadOnly Property Control As T

    End Class

End Namespace
