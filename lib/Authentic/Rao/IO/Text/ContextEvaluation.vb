Namespace Authentic.Rao.IO.Text

    ''' <summary>
    ''' Répond aux questions de contexte que pose une conversion : <paramref name="propertyName"/>
    ''' vaut "document.…" pour le document, "variable.…" pour la variable
    ''' <paramref name="variableName"/> ; la réponse est "oui", "non", ou Nothing quand la question
    ''' n'a pas de réponse.
    ''' </summary>
    Public Delegate Function ContextEvaluation(ByVal propertyName As String, ByVal document As Object, ByVal variableName As String) As String

End Namespace
