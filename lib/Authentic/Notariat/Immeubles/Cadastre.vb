Namespace Authentic.Notariat.Immeubles

    ''' <summary>
    ''' Une parcelle cadastrale d'un immeuble : volume, préfixe, section et numéro dans la section.
    ''' </summary>
    Public Class Cadastre

        Public Property Volume As String = ""

        Public Property Prefixe As String = ""

        Public Property Section As String = ""

        Public Property NumeroSection As String = ""

    End Class

End Namespace
