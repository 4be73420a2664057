''' <summary>
''' A user as GetUserXml describes it: domain, machine and profile in upper case, and Libelle, the
''' portal login read from exe\Evt\login.txt.
''' </summary>
Public Class User

    Public Domaine As String
    Public Machine As String
    Public Profil As String
    Public Libelle As String

End Class
