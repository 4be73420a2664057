Imports System.IO
Imports System.Net

Namespace Asp

    ''' <summary>
    ''' Accès au serveur de fichiers AUTHENTIC (V2) et à ses servlets, en HTTP.
    ''' </summary>
    Public Class AccesAsp

        ''' <summary>Fichier installé qui donne l'adresse du serveur AUTHENTIC.</summary>
        Public Const FICHIER_SERVEUR As String = "C:\Pelvimex\Authentic\Fichiers\serveurAuthentic.cfg"
        ''' <summary>Fichier qui donne l'id de la session ouverte sur le serveur.</summary>
        Public Const FICHIER_SESSION As String = "C:\Pelvimex\Authentic\Fichiers\sessionAuthentic.cfg"
        Private Const REPERTOIRE_TRACE As String = "C:\Pelvimex\Authentic\Journaux\"

        Private mUrlFichiers As String
        Private mFichierTrace As String

        ''' <param name="pUrlFichiers">Adresse du service de fichiers : serveur &amp; "/fichiers/"</param>
        ''' <param name="pFichierTrace">Nom du fichier de Journaux où les échecs sont tracés</param>
        Public Sub New(ByVal pUrlFichiers As String, ByVal pFichierTrace As String)
            mUrlFichiers = pUrlFichiers
            mFichierTrace = pFichierTrace
        End Sub

        ''' <summary>Adresse du serveur, sans le service de fichiers ni "/" final.</summary>
        Public ReadOnly Property BaseServerUrl() As String
            Get
                Return New Uri(New Uri(mUrlFichiers), "..").ToString().TrimEnd("/"c)
            End Get
        End Property

        ''' <summary>Adresse du serveur AUTHENTIC V2, lue dans le fichier installé, sans "/" final.</summary>
        Public Shared Function GetServeurAuthenticV2() As String
            Return File.ReadAllText(FICHIER_SERVEUR).Trim().TrimEnd("/"c)
        End Function

        ''' <summary>Id de la session AUTHENTIC V2 ; vide quand aucune session n'est écrite.</summary>
        Public Shared Function GetIdSessionAuthV2() As String
            If Not File.Exists(FICHIER_SESSION) Then Return ""
            Return File.ReadAllText(FICHIER_SESSION).Trim()
        End Function

        ''' <summary>
        ''' Envoie le fichier local pLocal au serveur, sous pDistant (chemin relatif à la zone,
        ''' "/" ou "\" comme séparateur). Faux, et l'échec tracé, quand l'envoi n'a pas abouti.
        ''' </summary>
        ''' <param name="pOption">Transmis au serveur tel quel ; AppMail le donne vrai pour les
        ''' fichiers classés dans un dossier</param>
        Public Function PutFile(ByVal pDistant As String, ByVal pLocal As String, ByVal pZone As ModAsp.E_ASP_ZONE,
                                ByVal pIdSession As String, ByVal pOption As Boolean) As Boolean
            Try
                Dim lChemin As String = pDistant.Replace("\", "/").TrimStart("."c, "/"c)
                Dim lUrl As String = mUrlFichiers & pZone.ToString() & "/" &
                    String.Join("/", Array.ConvertAll(lChemin.Split("/"c), AddressOf Uri.EscapeDataString)) &
                    "?session=" & Uri.EscapeDataString(pIdSession) & "&option=" & If(pOption, "1", "0")
                Dim lRequete As HttpWebRequest = DirectCast(WebRequest.Create(lUrl), HttpWebRequest)
                lRequete.Method = "PUT"
                Dim lOctets As Byte() = File.ReadAllBytes(pLocal)
                lRequete.ContentLength = lOctets.Length
                Using lFlux As Stream = lRequete.GetRequestStream()
                    lFlux.Write(lOctets, 0, lOctets.Length)
                End Using
                lRequete.GetResponse().Close()
                Return True
            Catch ex As Exception
                Trace("PutFile " & pDistant & " : " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Requête vers une adresse du serveur, relative à sa racine ("/servlet/..."). Chaque
        ''' requête a son propre groupe de connexions : une réponse que l'appelant lit sans la
        ''' fermer (Mono ne rend la connexion qu'à la fermeture) ne bloque pas les suivantes.
        ''' </summary>
        Public Function CreateWebRequest(ByVal pRelatif As String) As HttpWebRequest
            Dim lRequete As HttpWebRequest = DirectCast(WebRequest.Create(BaseServerUrl & pRelatif), HttpWebRequest)
            lRequete.ConnectionGroupName = Guid.NewGuid().ToString()
            Return lRequete
        End Function

        Private Sub Trace(ByVal pTexte As String)
            Try
                File.AppendAllText(REPERTOIRE_TRACE & mFichierTrace, Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & " AccesAsp " & pTexte & vbCrLf)
            Catch
            End Try
        End Sub

    End Class

End Namespace
