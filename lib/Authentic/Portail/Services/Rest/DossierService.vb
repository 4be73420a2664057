Imports Authentic.Portail.Data
Imports Newtonsoft.Json

Namespace Authentic.Portail.Services.Rest

    ''' <summary>Service REST des dossiers clients du portail : rest/dossier/&lt;id&gt;.</summary>
    Public Class DossierService
        Implements IDossierService

        Private mToken As AuthenticToken

        Public Sub New(ByVal pToken As AuthenticToken)
            mToken = pToken
        End Sub

        Public Function GetDossier(ByVal pId As String) As DossierPortail Implements IDossierService.GetDossier
            ' The id is escaped into one path segment. An unknown id or any other error status
            ' surfaces as RestException, not as Nothing.
            Return JsonConvert.DeserializeObject(Of DossierPortail)(RestException.Lire(mToken.CreerRequete("dossier/" & Uri.EscapeDataString(pId))))
        End Function

    End Class

End Namespace
