Namespace Authentic.Utile

    Public NotInheritable Class BooleanEx

        Private Sub New()
        End Sub

        ''' <summary>Vrai seulement pour une valeur présente et vraie (Nothing compte pour faux).</summary>
        Public Shared Function IsTrue(ByVal pValeur As Boolean?) As Boolean
            Return pValeur.HasValue AndAlso pValeur.Value
        End Function

    End Class

End Namespace
