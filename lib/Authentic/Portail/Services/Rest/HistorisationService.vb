Imports Newtonsoft.Json

Namespace Authentic.Portail.Services.Rest

    ''' <summary>
    ''' Service REST des versions historisées, sur le serveur de l'accès aux fichiers :
    ''' rest/historisation/version/&lt;type&gt; et rest/historisation/acte/&lt;numéro&gt; (lu, ou changé par un envoi).
    ''' </summary>
    Public Class HistorisationService
        Implements IHistorisationService

        ''' <summary>
        ''' These requests are built by AccesAsp.CreateWebRequest from an absolute "/rest/…" path,
        ''' not by the portal token. Their error responses still become RestException through
        ''' RestException.Envoyer.
        ''' </summary>
        Private mAsp As Asp.AccesAsp

        Public Sub New(ByVal pAsp As Asp.AccesAsp)
            mAsp = pAsp
        End Sub

        Public Function GetNumVersion(ByVal pType As E_HISTO_VERSION) As GetVersionReponse Implements IHistorisationService.GetNumVersion
            ' BIBLE.ToString() makes the path /rest/historisation/version/BIBLE.
            Return JsonConvert.DeserializeObject(Of GetVersionReponse)(RestException.Lire(mAsp.CreateWebRequest("/rest/historisation/version/" & pType.ToString())))
        End Function

        Public Function GetNumVersionActe(ByVal pNumActe As String) As GetVersionReponse Implements IHistorisationService.GetNumVersionActe
            Return JsonConvert.DeserializeObject(Of GetVersionReponse)(RestException.Lire(mAsp.CreateWebRequest("/rest/historisation/acte/" & Uri.EscapeDataString(pNumActe))))
        End Function

        Public Function SetNumVersionActe(ByVal pNumActe As String, ByVal pVersion As String) As GetVersionReponse Implements IHistorisationService.SetNumVersionActe
            ' A Nothing version is sent as an empty UTF-8 body. Per the interface, "" selects the
            ' current version, so Nothing and "" behave alike. The zero-length body still sets
            ' ContentLength to 0.
            Dim lReponse As Byte() = RestException.Envoyer(mAsp.CreateWebRequest("/rest/historisation/acte/" & Uri.EscapeDataString(pNumActe)),
                                                           "PUT", Text.Encoding.UTF8.GetBytes(If(pVersion, "")))
            ' The PUT reply is decoded as UTF-8 and parsed like the GET replies, so the caller
            ' sees the acte's resulting version and its aJour flag.
            Return JsonConvert.DeserializeObject(Of GetVersionReponse)(Text.Encoding.UTF8.GetString(lReponse))
        End Function

    End Class

End Namespace
