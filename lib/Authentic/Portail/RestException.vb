Imports System.IO
Imports System.Net

Namespace Authentic.Portail

    ''' <summary>
    ''' Réponse d'erreur d'un service REST du portail : son statut HTTP et le message du serveur,
    ''' fait pour être montré tel quel à l'utilisateur.
    ''' </summary>
    Public Class RestException
        Inherits Exception

        Public Sub New(ByVal pStatut As Integer, ByVal pMessage As String)
            MyBase.New(pMessage)
            Statut = pStatut
            ErrorMessage = pMessage
        End Sub

        Public ReadOnly Property ErrorMessage As String

        Friend ReadOnly Property Statut As Integer

        ''' <summary>
        ''' Envoie la requête (avec pCorps pour un envoi) et rend le corps de la réponse ; une réponse
        ''' d'erreur du serveur lève une RestException de son statut et de son texte.
        ''' </summary>
        Friend Shared Function Envoyer(ByVal pRequete As HttpWebRequest, ByVal pMethode As String, Optional ByVal pCorps As Byte() = Nothing) As Byte()
            pRequete.Method = pMethode
            Try
                If pCorps IsNot Nothing Then
                    pRequete.ContentLength = pCorps.Length
                    Using lFlux As Stream = pRequete.GetRequestStream()
                        lFlux.Write(pCorps, 0, pCorps.Length)
                    End Using
                End If
                Using lReponse As WebResponse = pRequete.GetResponse(), lMemoire As New MemoryStream()
                    lReponse.GetResponseStream().CopyTo(lMemoire)
                    Return lMemoire.ToArray()
                End Using
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                Using lReponse As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse), lLecteur As New StreamReader(lReponse.GetResponseStream(), Text.Encoding.UTF8)
                    Throw New RestException(CInt(lReponse.StatusCode), lLecteur.ReadToEnd())
                End Using
            End Try
        End Function

        ''' <summary>Le texte UTF-8 de la réponse à une lecture.</summary>
        Friend Shared Function Lire(ByVal pRequete As HttpWebRequest) As String
            Return Text.Encoding.UTF8.GetString(Envoyer(pRequete, "GET"))
        End Function

    End Class

End Namespace
