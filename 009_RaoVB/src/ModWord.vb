' Drives the editing of one document fetched from the server in Word, then returns it to the
' server once the user closes it. DoWord is the entry point. It first checks whether the local
' copy is already open in a running Word. It then starts Word through CreateApplicationWord,
' downloads the file with gAsp and opens it (text files are pasted into an RTF template), turns
' off protection and revision tracking, and hands over to DoLoopWord, which blocks until the close
' event and uploads the result. The helpers whose names end in Secure wrap Word COM calls in
' retries, short sleeps and message pumping, or in a retry/abandon dialog, because Word may be
' busy or unresponsive. The routines share state through module-level globals such as gMonWord,
' gMonDoc, gWordEvt, gDocSaved and gCmdArgs.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports Asp
Imports Authentic.Word
Imports Common.Logging
Imports Word = Microsoft.Office.Interop.Word
Imports Authentic.Rao
Imports Authentic.Rao.Word

Partial Module ModWord

    Private log As ILog = LogManager.GetLogger(GetType(ModWord))

#Region "Constantes"

    ''' <summary>
    ''' Cached Word version for GetWordVersion; Double.MinValue means it has not been read yet, so a
    ''' failed read is retried on the next call.
    ''' </summary>
    Private cWordVersion As Double = Double.MinValue

#End Region ' Constantes

#Region "Procedures"

    '---------------------------------------------------------------------------------
    Public Sub DoWord(ByVal dateSignature As String, _
                      ByVal cheminSous As String, _
                      ByVal nomFichier As String)
        '---------------------------------------------------------------------------------
        Dim wRetVal As Long
        ' Passed through to DoLoopWord as is; DoWord never assigns it.
        Dim hwndObject As IntPtr
        Dim Prev As IntPtr
        Dim nomfich As String
        Dim docName As String
        Dim NewInstance As Integer
        'Test sur presence de doc ouvert ou multi
        Dim MonListProc As Process()
        Dim MonProcess As Process
        Dim FichDoc As String
        ' Local working path; the server file is downloaded here, edited in place, uploaded from
        ' here and deleted at the end.
        nomfich = "C:\Pelvimex\Authentic\Fichiers\" & nomFichier
        ' The running-Word check only matters when a local copy from an earlier run is still
        ' present.
        If File.Exists(nomfich) = True Then
            MonListProc = Process.GetProcessesByName("WINWORD")
            If MonListProc.Length > 0 Then
                Try
                    ' Treats the object returned for this path as the already-open Word document,
                    ' whose Parent gives the Word application holding it.
                    gActe0Doc = DirectCast(NewGetObject(nomfich), Word.Document)
                    gMonWord = gActe0Doc.Parent
                    gMonWordManager = WordManager.GetOrAddManager(gMonWord)

                    gMonWord.Visible = True
                    ' The GetHwnd macro in Word returns the window handle that the two Win32 calls
                    ' below use to bring Word to the front.
                    wRetVal = gMonWord.Run("GetHwnd")

                    ClassWin32Api.SetForegroundWindow(CInt(wRetVal))
                    ClassWin32Api.BringWindowToTop(CInt(wRetVal))

                    gMonWord.Activate()
                    gMonWord.Application.DefaultSaveFormat = "Doc"
                    gMonWord.Options.BackgroundSave = False
                    If gMonWord.WindowState = Word.WdWindowState.wdWindowStateMinimize Then gMonWord.WindowState = Word.WdWindowState.wdWindowStateNormal

                    ' The warning is shown only when gNbAppRun equals 1, before this process ends.
                    If gNbAppRun = 1 Then
                        Dim Msg As New MsgRao
                        Msg.TextMsg = "Une anomalie a été détectée lors de la réactivation du document. " & vbNewLine & _
                                      "Sauvegardez votre travail et redémarrez votre poste."
                        Msg.AsBtAnnul = 0
                        Msg.AsBtNon = 0
                        Msg.ShowDialog()
                        Msg.Dispose()
                    End If

                    ' Ending this process leaves the existing Word session to the user instead of
                    ' opening the file a second time; if any step above throws, the catch clears
                    ' gMonWord and its manager, and the run goes on as a fresh open.
                    MonProcess = Process.GetCurrentProcess()
                    MonProcess.Kill()
                Catch ex As Exception
                    gMonWord = Nothing
                    gMonWordManager?.Dispose()
                    gMonWordManager = Nothing
                End Try
            End If
            ' Reset for every run before the document is opened.
            gVersionBibleHisto = "LAST"
            gVersionBibleHistoEx = Nothing

            Try
                ' For names starting with EFF or ORI, argument 7 is read as a number n, and the
                ' local file AC_n.doc is looked up; if that document is open in Word, the user is
                ' told to edit it there and DoWord returns before starting Word.
                If nomFichier.StartsWith("EFF") Or nomFichier.StartsWith("ORI") Then
                    If gCmdNbArgs >= 7 Then
                        If gCmdArgs(7) <> "" Then
                            Dim NumAcAvant As Integer
                            Dim NomFichAvant As String
                            Dim DocAvant As Word.Document
                            NumAcAvant = CInt(gCmdArgs(7))
                            NomFichAvant = "C:\Pelvimex\Authentic\Fichiers\" & "AC_" & NumAcAvant & ".doc"
                            DocAvant = DirectCast(NewGetObject(NomFichAvant), Word.Document)
                            ' Si le fichier de l'acte avant est ouvert on stoppe la procedure de travail sur l'acte 
                            If Not DocAvant Is Nothing Then
                                MsgRao.ShowOk("L'acte est ouvert." & vbCrLf &
                                              "Veuillez effectuer les modifications dans votre acte.")
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
        ' From here on every run uses a new Word instance created by CreateApplicationWord, with
        ' gMonWord and its manager reassigned.
        CreateApplicationWord()                         'Creation d'une instance de Word
        wRetVal = gMonWord.Run("GetHwnd")

        ClassWin32Api.SetForegroundWindow(CInt(wRetVal))
        ClassWin32Api.BringWindowToTop(CInt(wRetVal))

        NewInstance = 0
        ' With more than eight arguments and both 7 and 8 set, the file is fetched from the server
        ' path "." & arg7 & arg8. DocName still points at cheminSous & nomFichier, so DoLoopWord
        ' uploads the edited file to that location, not to the source path.
        If gCmdNbArgs > 8 Then
            If gCmdArgs(7) <> "" And gCmdArgs(8) <> "" Then
                gAsp.GetFile(AspFormatCheminContainers("." & gCmdArgs(7) & gCmdArgs(8)), nomfich, E_ASP_ZONE.E_ASP_ZONE_AUTRES, gIdAsp, False)
                FichDoc = nomfich
                DocName = "." & cheminSous & nomFichier
                NewInstance = 1
            End If
        End If

        ' Default case: download from and later upload to the same server path, "." & cheminSous &
        ' nomFichier.
        If NewInstance = 0 Then
            gAsp.GetFile(AspFormatCheminContainers("." & cheminSous & nomFichier), nomfich, E_ASP_ZONE.E_ASP_ZONE_AUTRES, gIdAsp, False)
            FichDoc = nomfich
            DocName = "." & cheminSous & nomFichier
        End If
        ''Cas des fichiers textes
        If File.Exists(nomfich) Then
            ' IndexOf matches ".txt" anywhere in the path. Text files are not opened directly: an
            ' RTF template is downloaded from the ETATS zone and opened, and the text is pasted
            ' into it.
            If nomfich.IndexOf(".txt") >= 0 Then
                gAsp.GetFile("./Pelvimex/Etats/Acte.rtf", "C:\Pelvimex\Authentic\Fichiers\Acte.rtf", E_ASP_ZONE.E_ASP_ZONE_ETATS, gIdAsp, False)
                Try
                    gMonDoc = gMonWord.Documents.Open("C:\Pelvimex\Authentic\Fichiers\Acte.rtf")
                Catch ex As Exception
                    ' Second attempt with explicit options, including OpenAndRepair, after the
                    ' plain open threw.
                    gMonDoc = gMonWord.Documents.Open("C:\Pelvimex\Authentic\Fichiers\Acte.rtf",
                                                      ConfirmConversions:=False,
                                                      [ReadOnly]:=False,
                                                      AddToRecentFiles:=False,
                                                      PasswordDocument:="",
                                                      PasswordTemplate:="",
                                                      Revert:=False,
                                                      WritePasswordDocument:="",
                                                      WritePasswordTemplate:="",
                                                      Format:=Word.WdOpenFormat.wdOpenFormatAuto,
                                                      Visible:=True,
                                                      OpenAndRepair:=True)
                End Try
                ' Screen updating is off during the paste and colouring and is switched back on
                ' afterwards; a failure while colouring is ignored, so that switch-back still
                ' runs.
                gMonWord.Application.ScreenUpdating = False
                InsertTxtFile(gMonDoc, nomfich)
                Try
                    gMonWord.Selection.WholeStory()
                    gMonWord.Selection.Font.Color = Word.WdColor.wdColorBlue
                    gMonWord.Selection.HomeKey(Word.WdUnits.wdStory)
                Catch ex As Exception
                End Try
                gMonWord.Application.ScreenUpdating = True
            Else
                ' A non-empty argument 1 opens the document read-only; DoLoopWord then skips
                ' saving and uploading.
                If gCmdArgs(1) <> "" Then
                    gMonDoc = OpenDocSecure(gMonWord, nomfich, True)
                Else
                    gMonDoc = OpenDocSecure(gMonWord, nomfich)
                End If
            End If
        Else
            ' No file came back from the server, so a new empty document is created and saved
            ' under the local path, in RTF format when the name ends with .rtf, so that a later
            ' save and upload has a file to send.
            gMonDoc = gMonWord.Documents.Add()
            If nomfich.EndsWith(".rtf") Then
                gMonWord.ActiveDocument.SaveAs(FileName:=nomfich, FileFormat:=Word.WdSaveFormat.wdFormatRTF)
            Else
                gMonWord.ActiveDocument.SaveAs(FileName:=nomfich)
            End If
        End If
        gMonWord.Visible = True
        gMonWord.Activate()
        ''Cas des fichier textes
        If nomfich.IndexOf(".txt") >= 0 Then
            gAsp.DeleteFile(AspFormatCheminContainers(DocName), E_ASP_ZONE.E_ASP_ZONE_AUTRES, gIdAsp, False)
            Try
                KillSecure(nomfich)
            Catch ex As Exception
            End Try
            nomfich = nomfich.Replace(".txt", ".rtf")
            nomFichier = nomFichier.Replace(".txt", ".rtf")
            gMonDoc.SaveAs(FileName:=nomfich, FileFormat:=Word.WdSaveFormat.wdFormatRTF)
            Try
                KillSecure("C:\Pelvimex\Authentic\Fichiers\Acte.rtf")
            Catch ex As Exception
            End Try
            FichDoc = nomfich
            DocName = "." & cheminSous & nomFichier
        End If

        Try
            ' Removes protection and turns off revision tracking and display so the user edits
            ' plain text; a failure is only traced.
            gMonDoc.Protect(Word.WdProtectionType.wdNoProtection)
            gMonDoc.TrackRevisions = False
            gMonDoc.PrintRevisions = False
            gMonDoc.ShowRevisions = False
            gMonDoc.TrackMoves = False
        Catch ex As Exception
            WriteTrace("Echec gMonDoc.Protect(Word.WdProtectionType.wdNoProtection, , ) " & ex.Message)
        End Try
        ' gDocName is the name DoLoopWord passes to the WordStopCancelSave macro, matching the
        ' WordStartCancelSave call below.
        gDocName = gMonDoc.Name
        gMonDoc.Activate()

        '--appel macro dans Word		
        gMonWord.Run("FiltreGenapi")

        ' The macro gets the document name and this process id; DoLoopWord calls
        ' WordStopCancelSave with the same pair once the document is closed.
        gMonWord.Run("WordStartCancelSave", gMonDoc.Name, Process.GetCurrentProcess().Id)
        ' Blocks until the user closes the document, then saves, uploads and closes Word.
        DoLoopWord(hwndObject, Prev, DocName, FichDoc)

        ' The local copy is deleted only after DoLoopWord has uploaded it.
        KillSecure(nomfich)

    End Sub


    ''' <summary>Inserer un fichier texte dans un document</summary>
    ''' <param name="DocWord">Document dans lequel inserer le fichier</param>
    ''' <param name="DocName">Fichier texte à inserer</param>
    Public Sub InsertTxtFile(DocWord As Word.Document, DocName As String)
        ' Reads the whole text file and pastes it into DocWord through the clipboard; a missing or
        ' empty file leaves the document unchanged.
        Dim fileContent As String
        Dim MonStream As Stream
        Dim TexteRead As StreamReader

        If File.Exists(DocName) Then
            ' FileShare.ReadWrite lets the file be read while another process still has it open.
            MonStream = File.Open(DocName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' Code page 28591 is ISO-8859-1 (Latin-1); the bytes are decoded with it, whatever
            ' encoding the file really uses.
            TexteRead = New StreamReader(MonStream, System.Text.Encoding.GetEncoding(28591))
            fileContent = TexteRead.ReadToEnd
            TexteRead.Close()

            If fileContent <> "" Then
                Dim RetVal As Integer
                Dim OldRtf As String
                ' The clipboard's RTF content is saved here and restored after the paste, so the
                ' user's clipboard survives the insertion.
                OldRtf = GetClipRtf()
                RetVal = 0
                Try
                    gDataObjOut.SetData(DataFormats.Text, False, fileContent)
                    ClipboardSetDataObjectSecure(gDataObjOut, False)
                    RaoPaste(DocWord.Name, 0, 0)
                Catch ex As Exception
                    RetVal = 1
                    ' A failed paste is reported to the user and traced, but the clipboard is
                    ' still restored below.
                    MsgBoxTrace("Impossible d'intégrer le fichier :" & DocName)
                    WriteTrace(ex.Message)
                End Try
                SetClipRtf(OldRtf)
            End If
        End If
    End Sub

    ''' <summary>Exécute la copie du document sans plantage et bloque la session sur un plantage word (utilisateur bloqué)</summary>
    ''' <param name="aDoc">Document</param>
    ''' <remarks>Avec réponse de l'utilisateur (sablier)</remarks>
    Public Sub ContentCopySecure(aDoc As Word.Document)
        ' Copies the whole document content to the clipboard, then pumps messages and waits 100 ms
        ' before the caller goes on; a failure is only traced.
        WriteTrace("ContentCopySecure")
        Try
            aDoc.Content.Copy()
            Application.DoEvents()
            Thread.Sleep(100)
        Catch ex As Exception
            WriteTraceException(ex)
        End Try
    End Sub

    ''' <summary>Exécute la sauvegarde du document sans plantage et bloque la session sur un plantage word (utilisateur bloqué)</summary>
    ''' <param name="aDoc">Document</param>
    ''' <remarks>Avec réponse de l'utilisateur (sablier)</remarks>
    Public Sub ContentSaveSecure(aDoc As Word.Document)
        ' Holds the last save exception, so its details can be shown if every attempt fails.
        Dim ex As Exception = Nothing
        Thread.Sleep(100)
        Application.DoEvents()
        WriteTrace("ContentSaveSecure")
        Dim i As Integer
        Dim RetValue As Integer = 0
        ' Up to four save attempts, 100 ms apart. After the third failure (i = 2), CheckWord asks
        ' the user to retry or abandon until Word answers, and one last attempt follows.
        For i = 0 To 3
            Try
                aDoc.Save()
                RetValue = 1
                Exit For
            Catch ex
                WriteTrace("ECHEC ContentSaveSecure : " + ex.Message)
                If i = 2 Then CheckWord()
            End Try
            Application.DoEvents()
            Thread.Sleep(100)
        Next
        ' RetValue stays 0 only when all four attempts threw, so ex then holds the last failure.
        If RetValue = 0 Then
            MsgBoxTrace(ex.Message + vbCrLf + ex.Source + vbCrLf + ex.StackTrace, MsgBoxStyle.OkOnly, "Rédaction interactive")
        Else
            WriteTrace("ContentSaveSecure OK")
        End If
    End Sub

    ''' <summary>Renvoi le parent Word d'un document au sein d'une procedure thread (bloque tant qu'il n'y a pas de reponse)</summary>
    ''' <param name="aDoc">Document</param>
    ''' <remarks>S'utilise de la même façon que l'accès aux propriétés d'un objet COM</remarks>
    Public Function GetParentSecure(aDoc As Word.Document) As Word.Application
        ' Reads aDoc.Parent up to six times, 100 ms apart, returning at the first success; after
        ' six failures the last exception is shown and Nothing is returned.
        Dim aWordApp As Word.Application
        Dim i As Integer
        Dim RetValue As Boolean = False
        Thread.Sleep(100)
        Application.DoEvents()
        WriteTrace("GetParentSecure")

        Dim ex As Exception
        For i = 0 To 5
            Try
                aWordApp = aDoc.Parent
                Return aWordApp
            Catch ex
                WriteTrace("ECHEC GetParentSecure : " + ex.Message)
            End Try
            Application.DoEvents()
            Thread.Sleep(100)
        Next
        ' RetValue is never set to True, so reaching this point means every attempt failed.
        If RetValue = False Then
            MsgBoxTrace(ex.Message + vbCrLf + ex.Source + vbCrLf + ex.StackTrace, MsgBoxStyle.OkOnly, "Rédaction interactive")
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Always returns gMonWord; the ActiveDocument read only probes whether Word answers, and a
    ''' failure is only traced.
    ''' </summary>
    Public Function GetWordSecure() As Word.Application
        WriteTrace("GetWordSecure")
        Try
            Dim ActiveDoc As Word.Document = gMonWord.ActiveDocument
            Return gMonWord
        Catch ex As Exception
            WriteTrace("ECHEC GetWordSecure : " + ex.Message)
        End Try
        Return gMonWord
    End Function

    ''' <summary>
    ''' Same protection and revision settings that DoWord applies after opening; errors are traced,
    ''' not raised.
    ''' </summary>
    Public Sub DisableRevisionsSecure(doc As Word.Document)
        Try
            doc.Protect(Word.WdProtectionType.wdNoProtection)
            doc.TrackRevisions = False
            doc.PrintRevisions = False
            doc.ShowRevisions = False
            doc.TrackMoves = False
        Catch ex As Exception
            WriteTrace("Echec DisableRevisionsSecure : " + ex.Message)
        End Try
    End Sub

    ''' <summary>Exécute l'ouverture du document sans plantage et bloque la session sur un plantage word (utilisateur bloqué)</summary>
    ''' <param name="pMonWord">Application Word</param>
    ''' <param name="pFileName">Nom du document</param>
    ''' <param name="pReadOnly">Document en lecture seule</param>
    ''' <returns>Document Word</returns>
    ''' <remarks>Avec réponse de l'utilisateur (sablier)</remarks>
    Public Function OpenDocSecure(pMonWord As Word.Application, pFileName As String, Optional pReadonly As Boolean = False, Optional pVisible As Boolean = True) As Word.Document
        ' Opens pFileName in pMonWord with up to five quick attempts, then one attempt with
        ' OpenAndRepair; returns Nothing if every open throws.
        Dim i As Integer
        Dim RetValue As Integer
        Dim ex As Exception = Nothing
        Dim adoc As Word.Document = Nothing
        Dim aWordDocs As Word.Documents
        ' Set to True for the whole open and back to False before returning; it is a global that
        ' other code reads.
        gByPassDocumentBeforeClose = True
        Thread.Sleep(100)
        Application.DoEvents()
        WriteTrace("OpenDocSecure " + pFileName)

        ' In write mode, a document that opens read-only counts as a failure: it is closed and the
        ' open is retried, up to five times, 200 ms apart.
        For i = 0 To 4
            Try
                If Not pReadonly Then
                    aWordDocs = pMonWord.Documents
                    aDoc = aWordDocs.Open(pFileName,
                                          Visible:=pVisible)
                    If Not aDoc.ReadOnly Then
                        RetValue = 1
                        Exit For
                    Else
                        WriteTrace("ECHEC OpenDocSecure : lecture seule détectée")
                        aDoc.Close()
                        aDoc = Nothing
                    End If
                Else
                    aWordDocs = pMonWord.Documents
                    ' The positional False and True are ConfirmConversions and ReadOnly, so this
                    ' branch asks for a read-only open.
                    aDoc = aWordDocs.Open(pFileName,
                                          False,
                                          True,
                                          Visible:=pVisible)
                    RetValue = 1
                    Exit For
                End If
            Catch ex
                WriteTrace("ECHEC OpenDocSecure : " + ex.Message)
            End Try
            Application.DoEvents()
            Thread.Sleep(200)
        Next

        Try
            ' Last attempt, run only when the loop did not succeed, with OpenAndRepair and
            ' explicit empty passwords.
            If RetValue = 0 Then
                If Not pReadonly Then
                    aDoc = pMonWord.Documents.Open(pFileName,
                                                    [ReadOnly]:=False,
                                                    AddToRecentFiles:=False,
                                                    PasswordDocument:="",
                                                    PasswordTemplate:="",
                                                    Revert:=False,
                                                    WritePasswordDocument:="",
                                                    WritePasswordTemplate:="",
                                                    Format:=Word.WdOpenFormat.wdOpenFormatAuto,
                                                    ConfirmConversions:=False,
                                                    Visible:=pVisible,
                                                    OpenAndRepair:=True)
                    ' Here a read-only result is kept and returned, with a warning to the user
                    ' that changes may not be saved.
                    If Not aDoc.ReadOnly Then
                        RetValue = 1
                    Else
                        WriteTrace("ECHEC OpenDocSecure avec params : lecture seule détectée")
                        MsgBoxTrace("Le document ne s'est ouvert qu'en lecture seule. " & vbNewLine &
                                    "Les modifications risquent de ne pas s'enregistrer correctement.")
                    End If
                Else
                    aDoc = pMonWord.Documents.Open(pFileName,
                                                    False,
                                                    True,
                                                    AddToRecentFiles:=False,
                                                    PasswordDocument:="",
                                                    PasswordTemplate:="",
                                                    Revert:=False,
                                                    WritePasswordDocument:="",
                                                    WritePasswordTemplate:="",
                                                    Format:=Word.WdOpenFormat.wdOpenFormatAuto,
                                                    Visible:=pVisible,
                                                    OpenAndRepair:=True)
                    RetValue = 1
                End If
            End If
        Catch ex
            WriteTrace("ECHEC OpenDocSecure avec params : " + ex.Message)
        End Try

        ' Exception details are shown only when no attempt succeeded and an exception was caught
        ' along the way.
        If RetValue = 0 Then
            If Not ex Is Nothing Then MsgBoxTrace(ex.Message + vbCrLf + ex.Source + vbCrLf + ex.StackTrace, MsgBoxStyle.OkOnly, "Rédaction interactive")
        Else
            WriteTrace("OpenDocSecure OK")
        End If
        gByPassDocumentBeforeClose = False
        Return adoc
    End Function

    ''' <summary>Supprimer en evitant les erreurs</summary>
    Public Sub KillSecure(pFile As String)
        ' Deletes a file without raising: an empty path or a missing file does nothing, and a
        ' failed delete is only traced.
        If pFile <> "" Then
            If File.Exists(pFile) Then
                Try
                    File.Delete(pFile)
                Catch ex As Exception
                    WriteTrace("Echec Supression : " & pFile)
                    WriteTraceException(ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Probes Word by reading the active document's name. On failure it asks the user through
    ''' MessagePasReponseWord and repeats until Word answers (True) or the dialog returns 2 (False).
    ''' </summary>
    Public Function CheckWord() As Boolean
        While True
            Try
                Dim DocName As String = gMonWord.ActiveDocument.Name
                Return True
            Catch ex As Exception
                If MessagePasReponseWord() = 2 Then
                    Return False
                End If
            End Try
        End While
        Return False
    End Function


    ''' <summary>Exécute la fermeture du document sans plantage et bloque la session sur un plantage word (utilisateur bloqué)</summary>
    ''' <param name="pDoc">Document à fermer</param>
    ''' <param name="pSave">True pour enregistrer à la fermeture, False sinon</param>
    ''' <returns>True si la fermeture est OK, False sinon</returns>
    ''' <remarks>Avec réponse de l'utilisateur (sablier)</remarks>
    Public Function CloseDocSecure(ByRef pDoc As Word.Document, ByVal pSave As Boolean) As String
        ' Closes pDoc, saving it when pSave is True, and repeats the close after each failure
        ' until it works or the user's dialog answer is 2.
        While True
            Try
                pDoc.Close(pSave)
                Return True
            Catch ex As Exception
                WriteTrace("ECHEC CloseDocSecure : " + ex.Message)
                If MessagePasReponseWord() = 2 Then Return False
            End Try
        End While
        Return False
    End Function

    ''' <summary>Test un acces pour verifier que word est bloqué</summary>
    ''' <param name="pDoc">Document d'interet</param>
    ''' <remarks>Avec réponse de l'utilisateur (sablier)</remarks>
    Public Function GetDocNameSecure(ByRef pDoc As Word.Document) As String
        ' Returns the document name, retrying after each failure until Word answers or the dialog
        ' returns 2, in which case "" is returned.
        While True
            Try
                Return pDoc.Name
            Catch ex As Exception
                WriteTrace("ECHEC GetDocNameSecure : " + ex.Message)
                If MessagePasReponseWord() = 2 Then Return ""
            End Try
        End While
        Return ""
    End Function

#End Region ' Procedures

#Region "Private"

    ''' <summary>
    ''' Shows the modal retry/abandon dialog and returns its returnValue; callers stop retrying only
    ''' when that value is 2.
    ''' </summary>
    Private Function MessagePasReponseWord() As Integer
        Dim msgBox As New Fen2Boutons("Pas de réponse de Word. " + vbCrLf +
                                      "Veuillez contrôler qu'aucune fenêtre n'est ouverte dans word et réessayer.",
                                      "Réessayer", "Abandonner")
        msgBox.ShowDialog()
        Return msgBox.returnValue
    End Function

#End Region ' Private

    ''' <summary>Version de Word</summary>
    ''' <param name="pWord">Application Word</param>
    Public Function GetWordVersion(pWord As Word.Application) As Double
        ' Word is asked only once; the value is cached in cWordVersion. Dots are turned into
        ' commas before CDbl, so a version string such as "16.0" is parsed with a comma decimal
        ' separator. If parsing fails, the value stays Double.MinValue.
        If cWordVersion = Double.MinValue Then
            Try
                Dim str = pWord.Version
                cWordVersion = CDbl(str.Replace(".", ","))
            Catch ex As Exception
            End Try
        End If
        Return cWordVersion
    End Function

    ''' <summary>
    ''' Brings the Word window that holds pDoc to the front, restores it if minimised and activates
    ''' pDoc; a failure in Activate is ignored.
    ''' </summary>
    Public Sub MettreDocDevant(pDoc As Word.Document)
        Dim Fen As Long
        ' The application comes from GetParentSecure, so a busy Word is retried before the GetHwnd
        ' macro runs.
        Dim pword As Word.Application = GetParentSecure(pDoc)
        Fen = pword.Run("GetHwnd")
        ClassWin32Api.SetForegroundWindow(CInt(Fen))
        ClassWin32Api.BringWindowToTop(CInt(Fen))
        Try
            pword.Activate()
        Catch ex As Exception

        End Try
        If pword.WindowState = Word.WdWindowState.wdWindowStateMinimize Then pword.WindowState = Word.WdWindowState.wdWindowStateNormal
        pDoc.Activate()
    End Sub

    ''' <summary>
    ''' Shows the FrBloqueEvt form unless gDebug is set; StopBloqueEvt disposes the same
    ''' gDialBloqueEvt, so each Stop must follow a Start made in the same debug mode.
    ''' </summary>
    Public Sub StartBloqueEvt()
        If Not gDebug Then
            gDialBloqueEvt = New FrBloqueEvt()
            gDialBloqueEvt.Show()
        End If
    End Sub

    Public Sub StopBloqueEvt()
        If Not gDebug Then
            ' VideMessage runs before the form is hidden and disposed.
            VideMessage()
            gDialBloqueEvt.Hide()
            gDialBloqueEvt.Dispose()

        End If
    End Sub
    ''' <summary>
    ''' Same foreground sequence as in DoWord, but any failure, such as a missing GetHwnd macro, is
    ''' ignored.
    ''' </summary>
    Public Sub SetWordForegroundWindow(ByRef pWord As Word.Application)
        Try
            Dim LocalHwnd As Long
            LocalHwnd = pWord.Run("GetHwnd")
            ClassWin32Api.SetForegroundWindow(CInt(LocalHwnd))
            ClassWin32Api.BringWindowToTop(CInt(LocalHwnd))
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Starts a Word instance for this run: gMonWord and its gMonWordManager, the close of its
    ''' documents reported to gMonWord_DocumentBeforeClose, saves in .doc and in the foreground.
    ''' </summary>
    Public Sub CreateApplicationWord()
        WriteTrace("CreateApplicationWord")
        gMonWord = WordHelper.CreateApplication()
        gMonWordManager = WordManager.GetOrAddManager(gMonWord)
        AddHandler gMonWord.DocumentBeforeClose, AddressOf gMonWord_DocumentBeforeClose
        gMonWord.Visible = True
        ' A failure while setting these options is only traced, so Word still starts.
        Try
            gMonWord.Application.DefaultSaveFormat = "Doc"
            gMonWord.Options.BackgroundSave = False
        Catch ex As Exception
            WriteTrace("CreateApplicationWord : options " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' WORD: waits until the user closes the document (gWordEvt 2, set by
    ''' gMonWord_DocumentBeforeClose), then, unless it was opened read-only (argument 1), saves it
    ''' and puts it back on the server at aDocName (zone AUTRES), and closes it and Word.
    ''' </summary>
    Public Sub DoLoopWord(ByVal hwndObject As IntPtr, ByVal Prev As IntPtr, ByVal aDocName As String, ByVal aFichDoc As String)
        WriteTrace("DoLoopWord " & aDocName)
        ' gWordEvt is cleared before the wait, so an event left over from an earlier run cannot
        ' end the loop early.
        gWordEvt = 0
        ' Pumps messages and sleeps KTIMETOSLEEP between checks; the loop ends on any non-zero
        ' gWordEvt.
        Do
            Application.DoEvents()
            Thread.Sleep(KConst.KTIMETOSLEEP)
        Loop While gWordEvt = 0

        gMonWord.Run("WordStopCancelSave", gDocName, Process.GetCurrentProcess().Id)
        If gCmdArgs(1) = "" Then
            ' gDocSaved = 0 forces a save before upload, so the file sent with PutFile is the
            ' edited local copy, aFichDoc.
            If gDocSaved = 0 Then ContentSaveSecure(gMonDoc)
            gAsp.PutFile(AspFormatCheminContainers(aDocName), aFichDoc, E_ASP_ZONE.E_ASP_ZONE_AUTRES, gIdAsp, False)
        End If
        Try
            ' Closes without saving, because any save was done above; a document the user already
            ' closed just throws, and that is traced.
            gMonDoc.Close(False)
        Catch ex As Exception
            WriteTrace("DoLoopWord : document déjà fermé")
        End Try
        ' Word is quit only when no other documents remain open in it.
        If gMonWord.Documents.Count = 0 Then CType(gMonWord, Word._Application).Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
        ' Cleared again so the next DoLoopWord starts from a known state.
        gWordEvt = 0
    End Sub
End Module
