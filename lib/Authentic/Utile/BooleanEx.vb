Imports System.Runtime.CompilerServices

Namespace Authentic.Utile

    Public Module BooleanEx

        ''' <summary>Vrai seulement pour une valeur présente et vraie (Nothing compte pour faux).</summary>
        <Extension()>
        Public Function IsTrue(ByVal pValeur As Boolean?) As Boolean
            Return pValeur.HasValue AndAlso pValeur.Value
        End Function

        <Extension()>
        Public Function IsTrue(ByVal pValeur As Boolean) As Boolean
            Return pValeur
        End Function

    End Module

End Namespace
