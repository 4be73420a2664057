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
                                ByVal pIdSession As String, Optional ByVal pOption As Boolean = False) As Boolean
            Try
                Dim lRequete As HttpWebRequest = RequeteFichier(pDistant, pZone, pIdSession, pOption, "")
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
        ''' Rapatrie pDistant (chemin relatif à la zone) dans le fichier local pLocal, qu'il remplace.
        ''' Faux, et l'échec tracé, quand le serveur ne l'a pas donné ; le fichier local reste alors tel quel.
        ''' </summary>
        Public Function GetFile(ByVal pDistant As String, ByVal pLocal As String, ByVal pZone As ModAsp.E_ASP_ZONE,
                                ByVal pIdSession As String, Optional ByVal pOption As Boolean = False) As Boolean
            Return Recevoir(pDistant, pLocal, pZone, pIdSession, pOption, "")
        End Function

        ''' <summary>
        ''' GetFile du fichier tel qu'il était dans la version binaryVersion de la matière juridique
        ''' ("" ou "LAST" : la version courante).
        ''' </summary>
        Public Function GetFileHisto(ByVal pDistant As String, ByVal pLocal As String, ByVal pZone As ModAsp.E_ASP_ZONE,
                                     ByVal pIdSession As String, ByVal binaryVersion As String) As Boolean
            Return Recevoir(pDistant, pLocal, pZone, pIdSession, False, binaryVersion)
        End Function

        ''' <summary>GetFile dans la session ouverte, qui dit son issue.</summary>
        Public Function GetFileAvecRetour(ByVal pDistant As String, ByVal pLocal As String,
                                          Optional ByVal pZone As ModAsp.E_ASP_ZONE = ModAsp.E_ASP_ZONE.DEFAUT) As ModAsp.E_ASP_RETOUR
            Return Retour(GetFile(pDistant, pLocal, pZone, GetIdSessionAuthV2()))
        End Function

        ''' <summary>GetFileHisto de la zone programme (la matière juridique) dans la session ouverte, qui dit son issue.</summary>
        Public Function GetFileAvecRetourHisto(ByVal pDistant As String, ByVal pLocal As String, ByVal pVersion As String) As ModAsp.E_ASP_RETOUR
            Return Retour(GetFileHisto(pDistant, pLocal, ModAsp.E_ASP_ZONE.ZONE_PROGRAMME, GetIdSessionAuthV2(), pVersion))
        End Function

        ''' <summary>Supprime pDistant de la zone ; faux, et l'échec tracé, quand le serveur ne l'a pas supprimé.</summary>
        Public Function DeleteFile(ByVal pDistant As String, ByVal pZone As ModAsp.E_ASP_ZONE, ByVal pIdSession As String,
                                   ByVal pOption As Boolean) As Boolean
            Return Demander("DELETE", "DeleteFile", RequeteFichier(pDistant, pZone, pIdSession, pOption, ""))
        End Function

        ''' <summary>Renomme pDistant en pNouveauNom dans son répertoire ; faux, et l'échec tracé, quand le serveur ne l'a pas fait.</summary>
        Public Function RenameFile(ByVal pDistant As String, ByVal pNouveauNom As String, ByVal pZone As ModAsp.E_ASP_ZONE,
                                   ByVal pIdSession As String) As Boolean
            Return Demander("MOVE", "RenameFile", RequeteFichier(pDistant, pZone, pIdSession, False, "", "&nouveauNom=" & Uri.EscapeDataString(pNouveauNom)))
        End Function

        ''' <summary>
        ''' Envoie les paramètres de formulaire pParam ("a=1&amp;b=2") au service pUrl du serveur
        ''' ("sixthSense/"), dans le corps (pPost) ou dans l'adresse, et rend le texte de la réponse ;
        ''' "" et l'échec tracé quand le service n'a pas répondu.
        ''' </summary>
        Public Function SendWebRequest(ByVal pUrl As String, ByVal pParam As String, ByVal pPost As Boolean) As String
            Try
                Dim lRequete As HttpWebRequest = CreateWebRequest("/" & pUrl & If(pPost, "", "?" & pParam))
                If pPost Then
                    lRequete.Method = "POST"
                    lRequete.ContentType = "application/x-www-form-urlencoded; charset=utf-8"
                    Dim lOctets As Byte() = Text.Encoding.UTF8.GetBytes(pParam)
                    lRequete.ContentLength = lOctets.Length
                    Using lFlux As Stream = lRequete.GetRequestStream()
                        lFlux.Write(lOctets, 0, lOctets.Length)
                    End Using
                End If
                Using lReponse As WebResponse = lRequete.GetResponse(), lLecteur As New StreamReader(lReponse.GetResponseStream(), Text.Encoding.UTF8)
                    Return lLecteur.ReadToEnd()
                End Using
            Catch ex As Exception
                Trace("SendWebRequest " & pUrl & " : " & ex.Message)
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Chemin d'un fichier de dossier pour la zone des containers : séparateurs "/", et la racine
        ''' des dossiers ("Pelvimex/Dossiers/", sous les trois casses connues) retirée.
        ''' </summary>
        Public Function AspFormatCheminContainers(ByVal pCheminFtp As String) As String
            Return pCheminFtp.Replace("\", "/").Replace("//", "/").Replace("./Pelvimex/Dossiers/", "") _
                .Replace("Pelvimex/Dossiers/", "").Replace("Pelvimex/dossiers/", "").Replace("pelvimex/dossiers/", "")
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

        ''' <summary>Requête vers un fichier du serveur : sa zone, son chemin relatif, la session, l'option et la version.</summary>
        Private Function RequeteFichier(ByVal pDistant As String, ByVal pZone As ModAsp.E_ASP_ZONE, ByVal pIdSession As String,
                                        ByVal pOption As Boolean, ByVal pVersion As String, Optional ByVal pSuite As String = "") As HttpWebRequest
            Dim lChemin As String = pDistant.Replace("\", "/").TrimStart("."c, "/"c)
            Return CreateWebRequest(New Uri(mUrlFichiers).AbsolutePath & NomZone(pZone) & "/" &
                String.Join("/", Array.ConvertAll(lChemin.Split("/"c), AddressOf Uri.EscapeDataString)) &
                "?session=" & Uri.EscapeDataString(If(pIdSession, "")) & "&option=" & If(pOption, "1", "0") &
                If(String.IsNullOrEmpty(pVersion), "", "&version=" & Uri.EscapeDataString(pVersion)) & pSuite)
        End Function

        ''' <summary>Le répertoire de la zone sur le serveur : le premier nom déclaré de sa valeur.</summary>
        Private Shared Function NomZone(ByVal pZone As ModAsp.E_ASP_ZONE) As String
            Dim lChamp As Reflection.FieldInfo = GetType(ModAsp.E_ASP_ZONE).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static) _
                .FirstOrDefault(Function(f) CInt(f.GetValue(Nothing)) = pZone)
            Return If(lChamp Is Nothing, CInt(pZone).ToString(), lChamp.Name)
        End Function

        Private Function Recevoir(ByVal pDistant As String, ByVal pLocal As String, ByVal pZone As ModAsp.E_ASP_ZONE,
                                  ByVal pIdSession As String, ByVal pOption As Boolean, ByVal pVersion As String) As Boolean
            Try
                Dim lOctets As Byte()
                Using lReponse As WebResponse = RequeteFichier(pDistant, pZone, pIdSession, pOption, pVersion).GetResponse(),
                      lMemoire As New MemoryStream()
                    lReponse.GetResponseStream().CopyTo(lMemoire)
                    lOctets = lMemoire.ToArray()
                End Using
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(pLocal)))
                File.WriteAllBytes(pLocal, lOctets)
                Return True
            Catch ex As Exception
                Trace("GetFile " & pDistant & " : " & ex.Message)
                Return False
            End Try
        End Function

        Private Function Demander(ByVal pMethode As String, ByVal pNom As String, ByVal pRequete As HttpWebRequest) As Boolean
            Try
                pRequete.Method = pMethode
                pRequete.GetResponse().Close()
                Return True
            Catch ex As Exception
                Trace(pNom & " " & pRequete.RequestUri.AbsolutePath & " : " & ex.Message)
                Return False
            End Try
        End Function

        Private Shared Function Retour(ByVal pFait As Boolean) As ModAsp.E_ASP_RETOUR
            Return If(pFait, ModAsp.E_ASP_RETOUR._7_Done, ModAsp.E_ASP_RETOUR._0_Echec)
        End Function

        Private Sub Trace(ByVal pTexte As String)
            Try
                File.AppendAllText(REPERTOIRE_TRACE & mFichierTrace, Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & " AccesAsp " & pTexte & vbCrLf)
            Catch
            End Try
        End Sub

    End Class

End Namespace
