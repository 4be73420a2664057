Namespace Authentic.Rao.Text

    ''' <summary>
    ''' Un texte riche lu : des paragraphes de textes et de variables, mis en forme par des styles
    ''' de type <typeparamref name="T"/>.
    ''' </summary>
    Public Interface IReadOnlyRichText(Of T)

        ''' <summary>Le séparateur des paragraphes quand le texte est mis à plat.</summary>
        ReadOnly Property NewLine As String

        ReadOnly Property Paragraphs As IReadOnlyList(Of Paragraph(Of T))

    End Interface

End Namespace
