Imports System.IO
Imports Newtonsoft.Json

Namespace Authentic.Portail.Services.Rest

    ''' <summary>Service REST des fichiers de l'étude : rest/fichierClient/&lt;type&gt;[/&lt;nom&gt;].</summary>
    Public Class FichierClientService
        Implements IFichierClientService

        Private mToken As AuthenticToken

        Public Sub New(ByVal pToken As AuthenticToken)
            mToken = pToken
        End Sub

        ''' <summary>Les noms des fichiers du type.</summary>
        Public Function GetListeFichier(ByVal pType As E_Type_Fichier_Client) As List(Of String) Implements IFichierClientService.GetListeFichier
            ' pType.ToString() gives the enum name, so Modele yields rest/fichierClient/Modele,
            ' not the number 1. The reply is read as a JSON array of file names.
            Return JsonConvert.DeserializeObject(Of List(Of String))(RestException.Lire(mToken.CreerRequete("fichierClient/" & pType.ToString())))
        End Function

        Public Sub GetFichier(ByVal pType As E_Type_Fichier_Client, ByVal pNom As String, ByVal pFichier As FileInfo) Implements IFichierClientService.GetFichier
            ' Unlike ActeService.Recevoir, a 404 is not caught here. Any error status throws
            ' RestException, and pFichier is not written.
            Dim lOctets As Byte() = RestException.Envoyer(Requete(pType, pNom), "GET")
            pFichier.Directory.Create()
            File.WriteAllBytes(pFichier.FullName, lOctets)
        End Sub

        Public Sub PutFichier(ByVal pType As E_Type_Fichier_Client, ByVal pNom As String, ByVal pFichier As FileInfo) Implements IFichierClientService.PutFichier
            ' The local file is sent whole as the PUT body. Errors surface only as exceptions,
            ' since nothing is returned.
            RestException.Envoyer(Requete(pType, pNom), "PUT", File.ReadAllBytes(pFichier.FullName))
        End Sub

        Public Sub DeleteFichier(ByVal pType As E_Type_Fichier_Client, ByVal pNom As String) Implements IFichierClientService.DeleteFichier
            ' DELETE is sent with no body, so no ContentLength or request stream is set.
            RestException.Envoyer(Requete(pType, pNom), "DELETE")
        End Sub

        Private Function Requete(ByVal pType As E_Type_Fichier_Client, ByVal pNom As String) As Net.HttpWebRequest
            ' Only the name is escaped. The type segment is an enum name and needs no escaping.
            Return mToken.CreerRequete("fichierClient/" & pType.ToString() & "/" & Uri.EscapeDataString(pNom))
        End Function

    End Class

End Namespace
