Namespace Authentic.Rao.Text

    ''' <summary>Un élément d'un paragraphe : un texte (<see cref="TextRun(Of T)"/>) ou une variable (<see cref="Variable(Of T)"/>).</summary>
    Public MustInherit Class RichTextElement(Of T)

        Public Property Style As T

    End Class

End Namespace
