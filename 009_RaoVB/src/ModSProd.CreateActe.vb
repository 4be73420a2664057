' Builds a sub-product Word document from a model and an act file, then saves, uploads and
' registers it. It works out the act path and reads an info file fetched from the server to decide
' the Aglae flag. It also uses a downloaded lock file, or the act being open in Word, to stop the
' whole process before building anything. Otherwise it replaces each bracketed placeholder with a
' variable value, inserts the act at [ACTE], and saves and uploads the result. Names starting with
' ":" go into the shared gVBATabDep arrays, and the document is appended to the parallel gTabDoc
' arrays before SaveSProd runs. The global Word instance gMonWord must already be running, since
' most steps drive it or its macros.
Imports System.IO
Imports Authentic.Rao
Imports Authentic.Rao.Data.IO
Imports Authentic.Word

Imports Microsoft.Office.Interop
Imports Authentic.Rao.Aglae.Word
Imports ClauseSpecifiqueAvance
Imports Authentic.Rao.Aglae.Data.IO
Imports DevExpress.XtraRichEdit
Imports Authentic.Configuration.AppConfig

Partial Friend Module ModSProd

    ''' <summary>
    ''' The act path comes from VBGetNameLocal; when aSActe is given, only its folder is kept and
    ''' the name becomes AC_&lt;aSActe&gt;.doc. aSProd names the saved result (aSProd &amp; ".doc"),
    ''' and aNomProd, aNumProd and aNbProd are only passed on to the display routines.
    ''' </summary>
    Public Sub CreateActeSProd(ByVal aSProd As String, ByVal aSModel As String, ByVal aSActe As String, ByVal aNomProd As String, ByVal aNumProd As Integer, ByVal aNbProd As Integer)

        ModTrace.WriteTrace("CreateActeSProd")
        Dim lSPath As String

        Dim lDocSProd As Word.Document
        Dim lDocSProdManager As DocManager

        Dim lsActe As String
        Dim lsFicActe As String
        Dim lsActeAglae As Boolean

        'Recuperation du nom de l'acte
        If aSActe = "" Then
            VBGetNameLocal(lSPath, gpxGlo, 25)
        Else
            VBGetNameLocal(lSPath, gpxGlo, 25)
            ' The +1 keeps the trailing backslash, so "C:\X\Y.doc" with aSActe "12" becomes
            ' "C:\X\AC_12.doc".
            lSPath = lSPath.Substring(0, lSPath.LastIndexOf("\") + 1) & "AC_" & aSActe & ".doc"
        End If

        'Nom avec extension du fichier
        lsActe = lSPath.Substring(lSPath.LastIndexOf("\") + 1)

        ' Keeps the text before the first dot, so "AC_12.doc" gives "AC_12_infos.txt"; lsActe must
        ' contain a dot, otherwise Substring raises an exception here.
        lsFicActe = System.IO.Path.GetFileNameWithoutExtension(lsActe.Substring(0, lsActe.IndexOf("."))) & "_infos.txt"

        'Recuperation du fichier txt sur le serveur pour voir si openverif ou openaglae
        SDosFileRecupFtp(lsFicActe)

        ' Stays False when the info file was not downloaded, cannot be read, or lacks the exact
        ' line tested below.
        lsActeAglae = False

        Dim sr As StreamReader
        Dim s As Stream
        Dim line As String

        ' The comparison below is exact and case-sensitive. The file is deleted only after a
        ' successful read, so the next run must fetch it again from the server.
        If File.Exists("C:\Pelvimex\Authentic\Fichiers\" & lsFicActe) Then
            Try
                ' FileShare.ReadWrite lets the file be read even while another process still has
                ' it open.
                s = File.Open("C:\Pelvimex\Authentic\Fichiers\" & lsFicActe, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                sr = New StreamReader(s)
                While sr.EndOfStream = False
                    line = sr.ReadLine()
                    If line = "AglaeActive=true" Then
                        lsActeAglae = True
                        Exit While
                    End If
                End While
                sr.Close()
                File.Delete("C:\Pelvimex\Authentic\Fichiers\" & lsFicActe)
            Catch ex As Exception
                WriteTrace("  Pb lors de la récupération du fichier infos" & ex.Message)
            End Try
        End If

        ' Screen updates stay off while the document is built; they are turned back on before each
        ' Quit and after the act insertion.
        gMonWord.Application.ScreenUpdating = False
        'Creation du document

        If aSModel <> "" Then
            Try
                ' If the model cannot be opened, a blank document is used instead, so construction
                ' goes on without the model's placeholders.
                lDocSProd = gMonWord.Documents.Add("C:\Pelvimex\Authentic\Fichiers\" & aSModel, False, Word.WdDocumentType.wdTypeDocument, True)
            Catch
                MsgBox("Ouverture du modèle C:\Pelvimex\Authentic\Fichiers\" & aSModel & " impossible.")
                lDocSProd = gMonWord.Documents.Add()
            End Try
        Else
            lDocSProd = gMonWord.Documents.Add()
        End If
        ' The manager wrapper is what SProdInitAglae receives together with the Aglae flag.
        lDocSProdManager = gMonWordManager.GetOrAddDocument(lDocSProd)
        ' View settings are cosmetic, so failures such as a missing active window are ignored.
        Try
            lDocSProd.ActiveWindow.View.ShowHiddenText = False
            lDocSProd.ActiveWindow.View.ShowFieldCodes = False
        Catch ex As Exception
        End Try
        Try
            gMonWord.ActiveWindow.View.Type = Word.WdViewType.wdPrintView
        Catch ex As Exception
        End Try

        SProdInitAglae(lDocSProdManager, lsActeAglae)

        Dim lsFicBlSerTrv As String
        ' For "AC_12.doc" this is "BL_AC_12.xml". The local copy is removed first so that the
        ' existence test after the download reflects only a file freshly fetched from the server.
        lsFicBlSerTrv = "BL_" & lsActe.Substring(0, lsActe.IndexOf(".")) & ".xml"

        If File.Exists("C:\Pelvimex\Authentic\Fichiers\" & lsFicBlSerTrv) Then
            File.Delete("C:\Pelvimex\Authentic\Fichiers\" & lsFicBlSerTrv)
        End If

        SDosFileRecupFtp(lsFicBlSerTrv)

        If File.Exists("C:\Pelvimex\Authentic\Fichiers\" & lsFicBlSerTrv) Then
            Dim lsUserBidon As UserGroup
            ' The lock file holds a UserGroup; only its first User is compared with the current
            ' user's Domaine, Machine and Profil.
            lsUserBidon = CType(DeSerializeObject("C:\Pelvimex\Authentic\Fichiers\" & lsFicBlSerTrv, GetType(UserGroup)), UserGroup)
            Dim lUser As UserGroup
            lUser = GetUserXml()

            ' Or (not OrElse) evaluates all three comparisons; any single difference means the act
            ' is held by another workstation.
            If lsUserBidon.User(0).Domaine <> lUser.User(0).Domaine Or _
               lsUserBidon.User(0).Machine <> lUser.User(0).Machine Or _
               lsUserBidon.User(0).Profil <> lUser.User(0).Profil Then
                Dim lFrmMsg As New MsgRao

                gMonWord.Application.ScreenUpdating = True
                ' Word is quit without saving and the message names the holder. The process is
                ' then killed, so nothing after this branch runs.
                CType(gMonWord, Word._Application).Quit(Word.WdSaveOptions.wdDoNotSaveChanges)

                lFrmMsg.TextMsg = "Impossible de constituer le produit demandé." & vbCrLf & _
                                 "L'acte est actif sur le poste désigné ci-dessous." & vbCrLf & _
                                 "Une opération d’ouverture puis de fermeture du document doit être effectuée à partir de ce poste." & vbCrLf & _
                                 "Veuillez contacter la personne concernée." & vbCrLf & vbCrLf & _
                                 lsUserBidon.User(0).Machine & vbCrLf & lsUserBidon.User(0).Profil & vbCrLf & lsUserBidon.User(0).Libelle
                lFrmMsg.AsBtAnnul = 0
                lFrmMsg.AsBtNon = 0
                lFrmMsg.ShowDialog()
                lFrmMsg.Dispose()

                Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()
                proc.Kill()
            Else
                'vérifier si l' acte est ouvert sur le poste
                If File.Exists(lSPath) Then

                    Dim lDocActe As Word.Document
                    ' The exclusive open is a probe: success means no process holds the file. An
                    ' IOException means something holds it, so GetObject tries to reach it as a
                    ' document in a running Word instance. Any other failure is treated as not
                    ' open.
                    Try
                        ' check if document currently open, and use it
                        Using lFsActe As FileStream = File.Open(lSPath, FileMode.Open, FileAccess.Read, FileShare.None)
                        End Using
                        ' The file could be opened exclusively, so no Word instance holds it.
                        lDocActe = Nothing
                    Catch ex_fichier_act_ouvert As IOException
                        Try
                            lDocActe = CType(GetObject(lSPath), Word.Document)
                        Catch ex_fichier_act_non_ouvert As Exception
                            lDocActe = Nothing
                        End Try
                    Catch ex_fichier_act_inaccessible As Exception
                        lDocActe = Nothing
                    End Try
                    'Récupérer l'instance de Word sur lequel l'acte est ouvert si existe.

                    If Not lDocActe Is Nothing Then
                        gMonWord.Application.ScreenUpdating = True
                        CType(gMonWord, Word._Application).Quit(Word.WdSaveOptions.wdDoNotSaveChanges)

                        MsgBox("Veuillez fermer votre acte ou le débloquer" & vbCrLf & _
                               "avant de constituer votre produit.", _
                               MsgBoxStyle.OkOnly, "Authen.Tic")
                        Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()
                        proc.Kill()
                    End If

                    ' Reaching this point means the lock file names this workstation and a local
                    ' act copy exists that is not open in Word. That local copy is used for the
                    ' build and backed up with a timestamp.
                    Dim lFrmMsg As New MsgRao

                    lFrmMsg.TextMsg = "ATTENTION" & vbCrLf & vbCrLf & _
                "Suite à une anomalie de fonctionnement, l'acte n’a pas été correctement" & vbCrLf & _
                "sauvegardé sur le serveur et la dernière version est toujours présente sur votre poste !" & vbCrLf & _
                "Cette version va être utilisée pour générer le sous-produit et" & vbCrLf & _
                "une copie de sauvegarde va être placée dans votre" & vbCrLf & _
                "dossier de sauvegarde accessible par le menu" & vbCrLf & _
                """Authentic/Fichiers sauvegardés"" de Word." & vbCrLf

                    lFrmMsg.MaximumSize = New Drawing.Size(640, 600)
                    lFrmMsg.Width = 640

                    lFrmMsg.AsBtAnnul = 0
                    lFrmMsg.AsBtNon = 0
                    lFrmMsg.ShowDialog()
                    lFrmMsg.Dispose()

                    'Sauvegarde du fichier
                    Try
                        Directory.CreateDirectory("C:\Pelvimex\Authentic\Sauvegarde")
                    Catch ex As Exception
                    End Try
                    Try
                        Dim DdV As Date = Now()
                        ' The prefix has the form yyyyMMdd_HHmmss_, so successive backups of the
                        ' same act do not overwrite one another.
                        Dim lsDdV As String = DdV.Year & Format(DdV.Month, "00") & Format(DdV.Day, "00") & "_" & _
                                Format(DdV.Hour, "00") & Format(DdV.Minute, "00") & Format(DdV.Second, "00") & "_"

                        File.Copy(lSPath, "C:\Pelvimex\Authentic\Sauvegarde\" & lsDdV & _
                                          lSPath.Substring(lSPath.LastIndexOf("\") + 1))
                    Catch ex As Exception
                    End Try
                Else
                    ' With no local copy, the act is fetched from the server by file name only.
                    SDosFileRecupFtp(lSPath.Substring(lSPath.LastIndexOf("\") + 1))
                End If
            End If
        Else
            ' Without a lock file on the server, the act is always fetched fresh.
            SDosFileRecupFtp(lSPath.Substring(lSPath.LastIndexOf("\") + 1))
        End If

        Dim lsVar As String 'nomvariable (champ)
        Dim lsRes As String 'resultat variable

        Try
            Try
                Dim lCom As String

                ' The RaoFind macro runs a Word wildcard search where [[] and []] match literal
                ' brackets, so "[[]*[]]" finds a bracketed token. The loop continues while the
                ' returned text is bracketed.
                lCom = gMonWord.Run("RaoFind", "[[]*[]]", True, "", True, Word.WdFindWrap.wdFindStop, False, False)

                While lCom.StartsWith("[") And lCom.EndsWith("]")
                    ' [ACTE] is skipped by collapsing the selection to its end, so the next search
                    ' moves past it; it is filled in after the loop.
                    If lCom <> "[ACTE]" Then
                        lsVar = lCom.Substring(1)
                        ' "[NOM]" becomes "NOM.1" before lookup through GetVariable.
                        lsVar = lsVar.Substring(0, lsVar.Length - 1) & ".1"
                        lsRes = GetVariable(lsVar)
                        ' Deleting the selected placeholder and typing the value replaces it in
                        ' place. Any exception in this loop silently stops further replacement.
                        lDocSProd.ActiveWindow.Selection.Delete()
                        lDocSProd.ActiveWindow.Selection.TypeText(lsRes)
                        Application.DoEvents()
                    Else
                        lDocSProd.ActiveWindow.Selection.Start = lDocSProd.ActiveWindow.Selection.End
                    End If

                    lCom = gMonWord.Run("RaoFind", "[[]*[]]", True, "", True, Word.WdFindWrap.wdFindStop, False, False)
                End While
            Catch ex As Exception
            End Try

            'Creation de l'ensemble sans desactiver les evenements
            lDocSProd.ActiveWindow.Selection.HomeKey(Word.WdUnits.wdStory, Word.WdMovementType.wdMove)
            lDocSProd.ActiveWindow.Selection.Find.ClearFormatting()

            ' The search wraps from the start of the document to select the [ACTE] placeholder,
            ' where the act file is inserted.
            gMonWord.Run("RaoFind", "[ACTE]", False, "", True, Word.WdFindWrap.wdFindContinue, False, False)

            lDocSProd.ActiveWindow.Selection.InsertFile(lSPath)

            lDocSProd.ActiveWindow.Selection.HomeKey(Word.WdUnits.wdStory, Word.WdMovementType.wdMove)

            Application.DoEvents()

            Try
                ' The local act copy is deleted once inserted; deletion errors are ignored.
                KillSecure(lSPath)
            Catch
            End Try

        Catch
            ' Any failure in this block only shows a message, and the document is still displayed
            ' and saved.
            MsgBox("Insertion de l'acte " & lSPath & " impossible.")
        End Try

        gMonWord.Application.ScreenUpdating = True

        AfficherGenerationDocSprod(lDocSProd, aSProd & ".doc", aNomProd, aNumProd, aNbProd)

        AddVarDtRepInDoc()

        AddVarVersionBibleHistoInDoc(1)

        'Passage en mode auto
        gIsAuthenticDoc = gMonWord.Run("InitDocumentAuthentic")
        ' DocumentAuthentic is run with 0 only when the InitDocumentAuthentic macro returns 1.
        If gIsAuthenticDoc = 1 Then
            gMonWord.Run("DocumentAuthentic", 0)
        End If

        Try
            ' A save failure exits before the upload and before the document is recorded in
            ' gTabDoc.
            lDocSProd.SaveAs("C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".doc")

        Catch
            MsgBoxTrace("Erreur lors de l'enregistrement du document """ & aSProd & ".doc"".", MsgBoxStyle.OkOnly, "Authen.Tic")
            Exit Sub
        End Try

        ' The upload copies the file to a SAV_ name, sends that copy so it is renamed to the real
        ' name on the server, then deletes the local SAV_ copy. The same sequence is repeated
        ' after the final changes.
        CopyFic("C:\Pelvimex\Authentic\Fichiers\" & lDocSProd.Name, "C:\Pelvimex\Authentic\Fichiers\" & "SAV_" & lDocSProd.Name)
        SDosFileSendRenameFtp("SAV_" & lDocSProd.Name, lDocSProd.Name)
        KillSecure("C:\Pelvimex\Authentic\Fichiers\" & "SAV_" & lDocSProd.Name)

        'remplissage dico pour menufichier : combinaison de ReglerDicoPourMenuFichier puis AfficherDico
        Try
            MemoSwitchAff(True)
            gMonWord.Run("RaoOpenDlgFiltre")
            MajOriEff(lDocSProd, 0)
            Dim lSNomArrayUCase() As String
            Dim lSValeurArray() As String
            Dim lSEtatArray() As String
            Dim lSIdArray() As String
            VarFromDoc(lDocSProd.Name, lSNomArrayUCase, lSValeurArray, lSEtatArray, lSIdArray)

            Dim lIindice As Integer
            If Not lSNomArrayUCase Is Nothing Then
                Dim lIPos As Integer
                For lIindice = 0 To UBound(lSNomArrayUCase)
                    ' Only variable names starting with ":" are recorded in the shared gVBATabDep
                    ' arrays.
                    If lSNomArrayUCase(lIindice)(0) = ":" Then
                        lIPos = -1
                        If Not gVBATabDepNomVar Is Nothing Then
                            lIPos = Array.IndexOf(gVBATabDepNomVar, lSNomArrayUCase(lIindice))
                        End If
                        ' An unknown name is appended. A one-element array holding "" is reused at
                        ' index 0 instead of being grown, and all four arrays are resized together
                        ' so their indices stay aligned.
                        If lIPos = -1 Then
                            If gVBATabDepNomVar Is Nothing Then
                                lIPos = 0
                                ReDim gVBATabDepNomVar(0)
                                ReDim gVBATabDepEtatVar(0)
                                ReDim gVBATabDepValVar(0)
                                ReDim gVBATabDepIdVar(0)
                            Else
                                If gVBATabDepNomVar.Length = 1 Then
                                    If gVBATabDepNomVar(0) = "" Then
                                        lIPos = 0
                                    End If
                                End If
                                If lIPos = -1 Then
                                    lIPos = gVBATabDepNomVar.Length
                                    ReDim Preserve gVBATabDepNomVar(lIPos)
                                    ReDim Preserve gVBATabDepEtatVar(lIPos)
                                    ReDim Preserve gVBATabDepValVar(lIPos)
                                    ReDim Preserve gVBATabDepIdVar(lIPos)
                                End If
                            End If
                            gVBATabDepNomVar(lIPos) = lSNomArrayUCase(lIindice)
                        End If
                    End If
                Next lIindice
            End If

            Try
                'récupération des variables de replie en mode aperçu
                'si pas de variable de replie pas de passage dans le try
                VBGetTabVarFromC(gVBATabDepNomVar, gVBATabDepEtatVar, gVBATabDepValVar, gVBATabDepIdVar, 1, 1)

                ' After VBGetTabVarFromC fills the arrays, every state is set to 2. If the call or
                ' UBound fails, for example on an empty array, the loop is skipped silently.
                Dim lIMaxBornVar As Integer
                lIMaxBornVar = UBound(gVBATabDepEtatVar)

                For lIindice = 0 To lIMaxBornVar
                    gVBATabDepEtatVar(lIindice) = 2
                Next
            Catch
            End Try
            MemoSwitchAff(False)

            ' gSpTexte picks RemoveAllHidden or DocumentAuthentic here, and later decides whether
            ' StartMonteFic runs.
            If GetAuthenticConfig("SpTexte") = "1" Then
                gSpTexte = 1
            Else
                gSpTexte = 0
            End If

            If gSpTexte = 1 Then
                gMonWord.Run("RemoveAllHidden")

            Else
                gMonWord.Run("DocumentAuthentic", 0)

            End If

            'Enregistrement de l'acte après les dernières modifs
            ContentSaveSecure(lDocSProd)
            CopyFic("C:\Pelvimex\Authentic\Fichiers\" & lDocSProd.Name, "C:\Pelvimex\Authentic\Fichiers\" & "SAV_" & lDocSProd.Name)
            SDosFileSendRenameFtp("SAV_" & lDocSProd.Name, lDocSProd.Name)
            KillSecure("C:\Pelvimex\Authentic\Fichiers\" & "SAV_" & lDocSProd.Name)
        Catch ex As Exception

            WriteTraceException(ex)
            MsgBoxTrace("Un problème est survenu lors du traitement du document Authentic. " & Chr(13) & _
                   "Certaines fonctionnalités vont être désactivées pour tenter de prendre " & Chr(13) & _
                   "en charge votre document. ", MsgBoxStyle.OkOnly, "Rédaction interactive")
            WriteTrace(ex.Message)

        End Try

        AfficherDocSprod(lDocSProd, aNumProd, aNbProd)

        ' The five parallel arrays grow by one together, and the new document occupies the last
        ' slot, gNbDoc - 1, with both flags at 0 and type "R".
        gNbDoc += 1

        ReDim Preserve gTabDoc(0 To gNbDoc - 1)
        ReDim Preserve gTabDocName(0 To gNbDoc - 1)
        ReDim Preserve gTabSSave(0 To gNbDoc - 1)
        ReDim Preserve gTabMajDtVar(0 To gNbDoc - 1)
        ReDim Preserve gTabDocType(0 To gNbDoc - 1)

        gTabMajDtVar(gNbDoc - 1) = 0
        gTabSSave(gNbDoc - 1) = 0

        gTabDoc(gNbDoc - 1) = lDocSProd
        gTabDocName(gNbDoc - 1) = lDocSProd.Name
        gTabDocType(gNbDoc - 1) = "R"

        ' The macro receives the document name and this process's id.
        gMonWord.Run("WordStartCancelSave", lDocSProd.Name, Process.GetCurrentProcess.Id)

        If gSpTexte = 0 Then
            ' The third StartMonteFic argument is 1 when the second command-line argument is
            ' empty, and 0 otherwise.
            If gCmdArgs(1) = "" Then
                StartMonteFic(lDocSProd.Name, gSProdList, 1)
            Else
                StartMonteFic(lDocSProd.Name, gSProdList, 0)
            End If

        End If

        ' Saves through the slot just filled, which holds lDocSProd.
        SaveSProd(gTabDoc(gNbDoc - 1).Name, 1)

    End Sub

End Module
