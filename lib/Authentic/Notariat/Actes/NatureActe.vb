Namespace Authentic.Notariat.Actes

    ''' <summary>
    ''' La nature d'un acte (vente, succession, ...) : son code et son libellé.
    ''' </summary>
    Public Class NatureActe

        Public Property Code As New CodeNature

        Public Property Libelle As String = ""

    End Class

End Namespace
