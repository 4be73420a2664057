Namespace Authentic.Rao.Text.RichText

    ''' <summary>Un texte riche en mémoire : ce que lit <c>DalvanexRichText.Reader</c>.</summary>
    Public Class RichTextDocument(Of T)
        Implements IRichText(Of T)

        Private ReadOnly _paragraphs As New List(Of Paragraph(Of T))

        Public Sub New(ByVal newLine As String)
            ' A Nothing newLine falls back to Environment.NewLine, so readers that flatten
            ' paragraphs always get a separator.
            Me.NewLine = If(newLine, Environment.NewLine)
        End Sub

        Public ReadOnly Property NewLine As String Implements IReadOnlyRichText(Of T).NewLine

        Public ReadOnly Property Paragraphs As IReadOnlyList(Of Paragraph(Of T)) Implements IReadOnlyRichText(Of T).Paragraphs
            Get
                ' The list itself is handed out, not a copy, so paragraphs appended later also
                ' show up through this property.
                Return _paragraphs
            End Get
        End Property

        ''' <summary>
        ''' Adds an empty paragraph at the end and returns it, so the caller fills its Elements
        ''' afterwards.
        ''' </summary>
        Public Function AppendParagraph(ByVal style As T) As Paragraph(Of T) Implements IRichText(Of T).AppendParagraph
            Dim p As New Paragraph(Of T)(style)
            _paragraphs.Add(p)
            Return p
        End Function

    End Class

End Namespace
