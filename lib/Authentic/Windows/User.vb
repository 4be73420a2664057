Namespace Authentic.Windows

    ''' <summary>Un utilisateur Windows : domaine, machine, profil (session) et libellé (nom connu du portail).</summary>
    Public Class User

        Public Domaine As String
        Public Machine As String
        Public Profil As String
        Public Libelle As String

    End Class

End Namespace
