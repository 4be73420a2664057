Namespace Authentic.Portail

    ''' <summary>
    ''' Jeton d'accès aux services REST du portail : l'adresse du serveur et la clé de l'application.
    ''' </summary>
    Public Class AuthenticToken

        Public Sub New(ByVal pBaseUrl As String, ByVal pCleApplication As String)
            BaseUrl = pBaseUrl
            CleApplication = pCleApplication
        End Sub

        Public ReadOnly Property BaseUrl As String
        Public ReadOnly Property CleApplication As String

        ''' <summary>Requête vers un service REST du portail (pRelatif : "mail/...").</summary>
        Friend Function CreerRequete(ByVal pRelatif As String) As Net.HttpWebRequest
            Dim lRequete As Net.HttpWebRequest = DirectCast(Net.WebRequest.Create(BaseUrl.TrimEnd("/"c) & "/rest/" & pRelatif), Net.HttpWebRequest)
            lRequete.Headers("X-Application-Key") = CleApplication
            Return lRequete
        End Function

    End Class

End Namespace
