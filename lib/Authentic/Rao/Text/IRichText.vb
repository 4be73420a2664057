Namespace Authentic.Rao.Text

    ''' <summary>Un texte riche que l'on construit paragraphe par paragraphe.</summary>
    Public Interface IRichText(Of T)
        Inherits IReadOnlyRichText(Of T)

        Function AppendParagraph(ByVal style As T) As Paragraph(Of T)

    End Interface

End Namespace
