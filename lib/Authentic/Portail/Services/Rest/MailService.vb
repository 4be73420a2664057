Imports System.IO

Namespace Authentic.Portail.Services.Rest

    ''' <summary>
    ''' Service REST des mails du portail.
    ''' </summary>
    Public Class MailService

        Private mToken As AuthenticToken

        Public Sub New(ByVal pToken As AuthenticToken)
            mToken = pToken
        End Sub

        ''' <summary>
        ''' Vrai quand le portail a activé la nouvelle interface des mails (SynchroMail) : les
        ''' programmes lui passent alors la main.
        ''' </summary>
        Public Function GetEtatActivationNouvelleInterface() As Boolean
            Using lReponse As Net.WebResponse = mToken.CreerRequete("mail/etatActivationNouvelleInterface").GetResponse()
                Using lLecteur As New StreamReader(lReponse.GetResponseStream())
                    Return Boolean.Parse(lLecteur.ReadToEnd().Trim())
                End Using
            End Using
        End Function

    End Class

End Namespace
