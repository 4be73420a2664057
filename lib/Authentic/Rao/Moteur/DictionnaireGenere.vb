Imports Authentic.Rao.Variables

Namespace Authentic.Rao.Moteur

    ''' <summary>
    ''' Les variables générées d'un dictionnaire de variables : une seule
    ''' <see cref="VariableGeneree"/> par variable et par indice.
    ''' </summary>
    Public Class DictionnaireGenere

        Private ReadOnly _generees As New Dictionary(Of Tuple(Of Variable, Integer), VariableGeneree)

        Public Sub New(ByVal dictionnaire As Dictionnaire)
            Me.Dictionnaire = dictionnaire
        End Sub

        Public ReadOnly Property Dictionnaire As Dictionnaire

        Public Function GetOrAddVariableGeneree(ByVal variable As Variable, ByVal index As Integer) As VariableGeneree
            Dim cle = Tuple.Create(variable, index)
            Dim vg As VariableGeneree = Nothing
            If Not _generees.TryGetValue(cle, vg) Then
                vg = New VariableGeneree(variable, New Index(index))
                _generees.Add(cle, vg)
            End If
            Return vg
        End Function

        ''' <summary>La variable générée du nom donné (sans indice) à cet indice.</summary>
        Public Function GetOrAddVariableGeneree(ByVal nom As String, ByVal index As Integer) As VariableGeneree
            Return GetOrAddVariableGeneree(Dictionnaire.GetOrAddVariable(nom), index)
        End Function

        ''' <summary>La variable générée de cette variable à cet indice si elle existe déjà, Nothing sinon.</summary>
        Public Function GetVariableGeneree(ByVal variable As Variable, ByVal index As Integer) As VariableGeneree
            Dim vg As VariableGeneree = Nothing
            _generees.TryGetValue(Tuple.Create(variable, index), vg)
            Return vg
        End Function

    End Class

End Namespace
