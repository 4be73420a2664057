Namespace Authentic.Rao.Text

    ''' <summary>Un paragraphe : son style et la suite de ses textes et variables.</summary>
    Public Class Paragraph(Of T)

        Public Sub New(ByVal style As T)
            Me.Style = style
        End Sub

        Public Property Style As T

        Public ReadOnly Property Elements As New List(Of RichTextElement(Of T))

    End Class

End Namespace
