Imports Authentic.Rao.Variables

Namespace Authentic.Rao.Moteur

    ''' <summary>
    ''' Une variable à un indice donné, telle que le moteur la génère dans une clause : sa valeur
    ''' (Nothing tant que le moteur n'en a pas donné) et l'identifiant de l'entité (personne,
    ''' immeuble...) qui la porte.
    ''' </summary>
    Public Class VariableGeneree

        Friend Sub New(ByVal variable As Variable, ByVal index As Index)
            Me.Variable = variable
            Me.Index = index
        End Sub

        Public ReadOnly Property Variable As Variable
        Public ReadOnly Property Index As Index
        Public Property Value As String
        Public Property IdEntite As String

        Public Overrides Function ToString() As String
            Return Variable.Nom & "." & Index.Valeur.ToString()
        End Function

    End Class

End Namespace
