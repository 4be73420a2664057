Namespace Authentic.Utile

    ''' <summary>
    ''' Dates écrites par leur mois : DateTimeEx.August(2019, 28) est le 28 août 2019.
    ''' </summary>
    Public NotInheritable Class DateTimeEx

        ''' <summary>
        ''' The class is never instantiated; it only holds shared factory methods.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The DateTime constructor throws ArgumentOutOfRangeException for a day outside the month:
        ''' 1 to 31 here, 1 to 30 for September.
        ''' </summary>
        Public Shared Function August(ByVal pAnnee As Integer, ByVal pJour As Integer) As DateTime
            Return New DateTime(pAnnee, 8, pJour)
        End Function

        Public Shared Function September(ByVal pAnnee As Integer, ByVal pJour As Integer) As DateTime
            Return New DateTime(pAnnee, 9, pJour)
        End Function

    End Class

End Namespace
