Namespace Authentic.Rao.Text

    Public Module ReadOnlyRichTextHelper

        ''' <summary>Les variables du texte, dans l'ordre où elles y figurent (une par occurrence).</summary>
        Public Iterator Function GetVariables(Of T)(ByVal text As IReadOnlyRichText(Of T)) As IEnumerable(Of IVariable(Of T))
            If text Is Nothing Then Return
            For Each p In text.Paragraphs
                For Each e In p.Elements
                    Dim v = TryCast(e, IVariable(Of T))
                    If v IsNot Nothing Then Yield v
                Next
            Next
        End Function

    End Module

End Namespace
