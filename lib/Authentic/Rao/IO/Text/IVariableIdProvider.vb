Namespace Authentic.Rao.IO.Text

    ''' <summary>Donne l'identifiant d'une variable dans le document, comme <see cref="VariableIdCallback"/>.</summary>
    Public Interface IVariableIdProvider

        Function GetVariableId(ByVal variableName As String) As String

    End Interface

End Namespace
