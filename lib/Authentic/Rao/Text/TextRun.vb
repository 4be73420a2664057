Namespace Authentic.Rao.Text

    ''' <summary>Un texte d'un seul style.</summary>
    Public Class TextRun(Of T)
        Inherits RichTextElement(Of T)

        Public Sub New(ByVal text As String, ByVal style As T)
            Me.Text = text
            ' Style lives on the base RichTextElement, so runs and variables carry their style the
            ' same way.
            Me.Style = style
        End Sub

        Public Property Text As String

    End Class

End Namespace
