Namespace Authentic.Rao.IO.Text

    ''' <summary>Donne l'identifiant d'une variable dans le document, son nom suivi de l'indice (":V_6.1").</summary>
    Public Delegate Function VariableIdCallback(ByVal variableName As String) As String

End Namespace
