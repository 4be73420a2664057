Imports Authentic.Rao.IO.Text.RichText
Imports Authentic.Rao.Text

Namespace Authentic.Rao.IO.Text

    ''' <summary>
    ''' Donne la valeur d'une variable d'une clause, en texte riche ; <paramref name="defaultContent"/>
    ''' est le contenu que la clause lui donne par défaut.
    ''' </summary>
    Public Delegate Function VariableEvaluationCallback(Of T)(ByVal variableName As String, ByVal defaultContent As IReadOnlyRichText(Of T)) As RichTextFormat

End Namespace
