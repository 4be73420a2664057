Imports System.IO
Imports Authentic.Portail.Data
Imports Newtonsoft.Json

Namespace Authentic.Portail.Services.Rest

    ''' <summary>
    ''' Service REST des actes du portail : rest/acte/&lt;id&gt; (l'acte), rest/acte/document/&lt;id&gt;/&lt;version&gt;
    ''' (son document) et rest/acte/&lt;note|piecejointe|mail|element&gt;/&lt;id&gt; (les fichiers rangés).
    ''' </summary>
    Public Class ActeService
        Implements IActeService

        ''' <summary>
        ''' The token supplies the server address and application key. Every request below is built
        ''' by CreerRequete under "rest/acte/…".
        ''' </summary>
        Private mToken As AuthenticToken

        Public Sub New(ByVal pToken As AuthenticToken)
            mToken = pToken
        End Sub

        Public Function GetActe(ByVal pId As String) As ActePortail Implements IActeService.GetActe
            ' The id goes through Uri.EscapeDataString, so an id like "a/b" becomes "a%2Fb" and
            ' stays one path segment. Any error response, including 404, is thrown as
            ' RestException. Unlike the file methods, this overload never reports a missing acte
            ' by returning false.
            Return JsonConvert.DeserializeObject(Of ActePortail)(RestException.Lire(mToken.CreerRequete("acte/" & Uri.EscapeDataString(pId))))
        End Function

        ''' <summary>Le document de l'acte dans sa version pVersion.</summary>
        Public Function GetActe(ByVal pId As String, ByVal pVersion As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.GetActe
            ' The id and version are escaped separately and form two segments:
            ' acte/document/<id>/<version>. Going through Recevoir means a 404 returns False and
            ' leaves pFichier untouched.
            Return Recevoir("document/" & Uri.EscapeDataString(pId) & "/" & Uri.EscapeDataString(pVersion), pFichier)
        End Function

        Public Function GetNoteDossier(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.GetNoteDossier
            Return Recevoir("note/" & Uri.EscapeDataString(pId), pFichier)
        End Function

        Public Function PutNoteDossier(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.PutNoteDossier
            ' Like every Put below, this returns True or throws. Envoyer has no path that returns
            ' False.
            Return Envoyer("note/" & Uri.EscapeDataString(pId), pFichier)
        End Function

        Public Function GetPieceJointe(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.GetPieceJointe
            Return Recevoir("piecejointe/" & Uri.EscapeDataString(pId), pFichier)
        End Function

        Public Function PutPieceJointe(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.PutPieceJointe
            Return Envoyer("piecejointe/" & Uri.EscapeDataString(pId), pFichier)
        End Function

        Public Function GetMail(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.GetMail
            Return Recevoir("mail/" & Uri.EscapeDataString(pId), pFichier)
        End Function

        Public Function PutMail(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.PutMail
            Return Envoyer("mail/" & Uri.EscapeDataString(pId), pFichier)
        End Function

        Public Function GetElement(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.GetElement
            Return Recevoir("element/" & Uri.EscapeDataString(pId), pFichier)
        End Function

        Public Function PutElement(ByVal pId As String, ByVal pFichier As FileInfo) As Boolean Implements IActeService.PutElement
            Return Envoyer("element/" & Uri.EscapeDataString(pId), pFichier)
        End Function

        ''' <summary>Écrit le fichier du portail dans pFichier ; faux quand le portail ne l'a pas.</summary>
        Private Function Recevoir(ByVal pRelatif As String, ByVal pFichier As FileInfo) As Boolean
            Dim lOctets As Byte()
            Try
                ' Only status 404 becomes False. Any other error status propagates as
                ' RestException. A failure with no HTTP response propagates as WebException.
                lOctets = RestException.Envoyer(mToken.CreerRequete("acte/" & pRelatif), "GET")
            Catch ex As RestException When ex.Statut = 404
                Return False
            End Try
            ' The parent directory is created before writing. Create does nothing when the
            ' directory already exists.
            pFichier.Directory.Create()
            ' The file is written only after the whole body has been read. A failed request
            ' therefore never truncates an existing file. An existing file is overwritten.
            File.WriteAllBytes(pFichier.FullName, lOctets)
            Return True
        End Function

        Private Function Envoyer(ByVal pRelatif As String, ByVal pFichier As FileInfo) As Boolean
            ' The whole file is read into memory and sent as the PUT body with its ContentLength.
            ' A missing local file throws here, before any request is sent.
            RestException.Envoyer(mToken.CreerRequete("acte/" & pRelatif), "PUT", File.ReadAllBytes(pFichier.FullName))
            Return True
        End Function

    End Class

End Namespace
