Imports System.IO

Namespace Authentic.Portail.Services

    ''' <summary>
    ''' Fichiers que l'étude range sur le portail, par type (les modèles de documents) ; un refus du
    ''' portail lève une RestException de son message.
    ''' </summary>
    Public Interface IFichierClientService
        Function GetListeFichier(ByVal pType As E_Type_Fichier_Client) As List(Of String)
        Sub GetFichier(ByVal pType As E_Type_Fichier_Client, ByVal pNom As String, ByVal pFichier As FileInfo)
        Sub PutFichier(ByVal pType As E_Type_Fichier_Client, ByVal pNom As String, ByVal pFichier As FileInfo)
        Sub DeleteFichier(ByVal pType As E_Type_Fichier_Client, ByVal pNom As String)
    End Interface

End Namespace
