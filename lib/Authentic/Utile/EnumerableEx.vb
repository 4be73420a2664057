Imports System.Collections
Imports System.Runtime.CompilerServices

Namespace Authentic.Utile

    Public Module EnumerableEx

        ''' <summary>Vrai quand la suite ne contient aucun élément.</summary>
        <Extension()>
        Public Function IsEmpty(ByVal pSuite As IEnumerable) As Boolean
            Dim lEnumerateur As IEnumerator = pSuite.GetEnumerator()
            Return Not lEnumerateur.MoveNext()
        End Function

        ''' <summary>Vrai quand la suite est Nothing ou ne contient aucun élément.</summary>
        <Extension()>
        Public Function IsNullOrEmpty(ByVal pSuite As IEnumerable) As Boolean
            Return pSuite Is Nothing OrElse IsEmpty(pSuite)
        End Function

    End Module

End Namespace
