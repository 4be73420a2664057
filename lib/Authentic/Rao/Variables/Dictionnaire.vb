Namespace Authentic.Rao.Variables

    ''' <summary>
    ''' Un dictionnaire de variables : une seule instance de <see cref="Variable"/> par nom, de sorte
    ''' que les variables se comparent par référence. Un dictionnaire peut s'appuyer sur un
    ''' dictionnaire parent, dont il rend les variables plutôt que d'en créer de nouvelles ; une
    ''' variable peut y avoir des noms de remplacement (alias).
    ''' </summary>
    Public Class Dictionnaire

        Private ReadOnly _parent As Dictionnaire
        Private ReadOnly _variables As New Dictionary(Of String, Variable)(StringComparer.Ordinal)
        Private ReadOnly _membres As New HashSet(Of Variable)

        Public Sub New()
        End Sub

        Public Sub New(ByVal parent As Dictionnaire)
            _parent = parent
        End Sub

        ''' <summary>La variable de ce nom (ou de cet alias) dans le dictionnaire ou ses parents, Nothing sinon.</summary>
        Private Function GetVariable(ByVal nom As String) As Variable
            Dim v As Variable = Nothing
            If _variables.TryGetValue(nom, v) Then Return v
            Return _parent?.GetVariable(nom)
        End Function

        ''' <summary>La variable de ce nom, créée dans ce dictionnaire si ni lui ni ses parents ne la connaissent.</summary>
        Public Function GetOrAddVariable(ByVal nom As String) As Variable
            Dim v As Variable = GetVariable(nom)
            If v Is Nothing Then
                v = New Variable(nom)
                AddVariable(v)
            End If
            Return v
        End Function

        ''' <summary>
        ''' L'élément <paramref name="position"/> d'une variable indexée : le nom remplace le "@" du
        ''' nom de la collection par la position (":1B_608_@" et 3 donnent ":1B_608_3"), ou lui
        ''' ajoute la position quand il n'a pas de "@" (":1B_608_" donne aussi ":1B_608_3").
        ''' </summary>
        Public Function GetOrAddVariable(ByVal variableIndexee As Variable, ByVal position As Integer) As Variable
            Dim nom As String = variableIndexee.Nom
            nom = If(nom.Contains("@"), nom.Replace("@", position.ToString()), nom & position.ToString())
            Dim v As Variable = GetOrAddVariable(nom)
            If Not v.IsVariableIndexee Then v.SetIndexation(variableIndexee, position)
            Return v
        End Function

        ''' <summary>Ajoute la variable à ce dictionnaire, sous son nom.</summary>
        Public Sub AddVariable(ByVal variable As Variable)
            _variables(variable.Nom) = variable
            _membres.Add(variable)
        End Sub

        ''' <summary>Fait de <paramref name="nom"/> un autre nom de la variable dans ce dictionnaire.</summary>
        Public Sub SetAlternateName(ByVal variable As Variable, ByVal nom As String)
            _variables(nom) = variable
            _membres.Add(variable)
        End Sub

        ''' <summary>True si la variable a été ajoutée à ce dictionnaire même (les parents ne comptent pas).</summary>
        Public Function Contains(ByVal variable As Variable) As Boolean
            Return variable IsNot Nothing AndAlso _membres.Contains(variable)
        End Function

    End Class

End Namespace
