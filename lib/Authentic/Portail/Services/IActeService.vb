Imports System.IO
Imports Authentic.Portail.Data

Namespace Authentic.Portail.Services

    ''' <summary>
    ''' Service des actes du portail : l'acte, ses versions du document, et les fichiers que le
    ''' portail range pour lui (notes de dossier, pièces jointes, mails, éléments). Les Get écrivent
    ''' le fichier dans pFichier et rendent faux quand le portail ne l'a pas ; les Put l'envoient.
    ''' </summary>
    Public Interface IActeService
        Function GetActe(ByVal pId As String) As ActePortail
        Function GetActe(ByVal pId As String, ByVal pVersion As String, ByVal pFichier As FileInfo) As Boolean
        Function GetNoteDossier(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean
        Function PutNoteDossier(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean
        Function GetPieceJointe(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean
        Function PutPieceJointe(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean
        Function GetMail(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean
        Function PutMail(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean
        Function GetElement(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean
        Function PutElement(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean
    End Interface

End Namespace
