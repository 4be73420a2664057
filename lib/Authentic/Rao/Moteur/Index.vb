Namespace Authentic.Rao.Moteur

    ''' <summary>L'indice d'une occurrence de clause (1 pour la première), qui suffixe le nom des variables (":V_6.1").</summary>
    Public Class Index

        Public Sub New(ByVal valeur As Integer)
            Me.Valeur = valeur
        End Sub

        Public ReadOnly Property Valeur As Integer

    End Class

End Namespace
