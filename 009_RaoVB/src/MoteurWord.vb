' Runs one Word session for a single document file. Demarrer starts Word and opens the file, or
' creates and saves it. It publishes the application and document into shared globals, brings Word
' to the front and runs BoucleEvenement, and passes the path to KillSecure once the loop returns.
' MoteurCloseDoc is hooked to the manager's BeforeCloseDocument and records a close request in the
' shared gWordEvt flag. SauvegardeDocument saves the open document, hands a temporary SAV_ copy to
' SaveDocument subscribers, and brackets the work with SavOk and SavDone marker files.
' ReactiverDocument brings a running Word to the front for the file and then ends this process.
Imports System.Threading
Imports Common.Logging
Imports Authentic.Utile.Logging
Imports Telmenia = Authentic
Imports Word = Microsoft.Office.Interop.Word
Partial Public Class MoteurWord

    Private log As ILog = LogManager.GetLogger(GetType(MoteurWord))

    Private lectureSeule As Boolean = False

    ''' <summary>
    ''' File handled by this instance: Demarrer opens it if it exists and otherwise creates it at
    ''' this path, and ReactiverDocument looks it up in a running Word.
    ''' </summary>
    Private fichier As IO.FileInfo

    ''' <summary>
    ''' Set from fichier through FileNameEx.GetFileName in the constructor, then published as
    ''' gDocName and passed to the WordStartCancelSave macro.
    ''' </summary>
    Private nomDocument As String

    Private wordApp As Microsoft.Office.Interop.Word.Application

    Private wordDoc As Microsoft.Office.Interop.Word.Document

    Public Delegate Sub SaveDocumentHandler(ByVal fichierSav As IO.FileInfo)

    ''' <summary>
    ''' Subscribers receive a FileInfo for a temporary SAV_ copy, not for the working file.
    ''' </summary>
    Public Event SaveDocument As SaveDocumentHandler


    Public Sub New(ByVal pFichier As IO.FileInfo, Optional ByVal pLectureSeule As Boolean = False)
        Me.fichier = pFichier
        Me.nomDocument = Telmenia.Utile.FileNameEx.GetFileName(fichier).Name
        Me.lectureSeule = pLectureSeule
    End Sub

    ''' <summary>Cette méthode permet de réactiver une session Word.</summary>
    ''' <remarks>Méthode utilisée dans le cadre de l'outil de redaction lorsque Word n'est pas sûr</remarks>
    Public Sub ReactiverDocument()

        ' Does nothing unless the file exists and at least one WINWORD process is running.
        If IO.File.Exists(fichier.FullName) Then
            Dim ProcessList() As Process
            ProcessList = Process.GetProcessesByName("WINWORD")
            If ProcessList.Length > 0 Then
                Dim lngHWnd As Long
                Try
                    Dim Wrd As Word.Document = NewGetObject(fichier.FullName)
                    Dim AppWord As Word.Application = Wrd.Parent
                    AppWord.Visible = True
                    ' Runs a Word macro named GetHwnd, and its return value serves as the window
                    ' handle for the two Win32 foreground calls.
                    lngHWnd = AppWord.Run("GetHwnd")
                    ClassWin32Api.SetForegroundWindow(lngHWnd)
                    ClassWin32Api.BringWindowToTop(lngHWnd)
                    AppWord.Activate()
                    If AppWord.WindowState = Word.WdWindowState.wdWindowStateMinimize Then
                        AppWord.WindowState = Word.WdWindowState.wdWindowStateNormal
                    End If

                    'Normalement la réactivation de word se fait rapidement. 
                    'On avertit l'utilisateur et on tue la session
                    'Raovb.
                    'L'utilisateur peut alors redémarrer sa session RAO.
                    If Process.GetProcessesByName("RaoVB").Length = 1 Then

                        Dim mr As MsgRao
                        mr = New MsgRao
                        mr.TextMsg = "Une anomalie a été détectée lors de la réactivation du document. " & vbCrLf & "Sauvegardez votre travail et redémarrez votre poste."
                        mr.AsBtAnnul = 0
                        mr.AsBtNon = 0
                        mr.ShowDialog()
                        mr.Dispose()
                    End If
                    Process.GetCurrentProcess.Kill()

                Catch ex As Exception
                    ' If any step in the block throws, the process is not killed and only the
                    ' wordApp field is cleared.
                    wordApp = Nothing
                End Try
            End If

        End If
    End Sub


    Public Function Demarrer() As Boolean
        log.Info("MoteurWord - Demarrer")
        ' Once the event loop runs, the document is the user's: a later error leaves Word open.
        Dim lBoucleDemarree As Boolean = False

        Try
            log.Info("MoteurWord - Creation Word")
            'Usine Word
            Dim lngHWnd As Long
            lngHWnd = 0
            wordApp = Telmenia.Word.WordHelper.CreateApplication()

            'Temps thermomètre
            gFenThermo.Avancer(1)

            'Ouverture ou création
            log.Info("MoteurWord - Ouverture document")
            ' An existing file is opened; otherwise a new document is created and saved under the
            ' path right away, so the file exists on disk from the start.
            If System.IO.File.Exists(fichier.FullName) Then
                wordDoc = Telmenia.Word.WordHelper.TryOpen(wordApp, fichier.FullName, True, True, True, 3)
            Else
                wordDoc = Telmenia.Word.WordHelper.TryOpenNew(wordApp, True, True, 3)
                Telmenia.Word.WordHelper.TrySaveAs(wordDoc, fichier.FullName, , 3)

            End If

            'Temps thermomètre
            gFenThermo.Avancer(1)

            ' Affectation des variables globales
            gMonWord = wordApp
            ' Publishes the session to shared globals, and the close handler is later attached to
            ' the manager obtained here.
            gMonWordManager = Telmenia.Word.WordManager.GetOrAddManager(gMonWord)
            gActe0Doc = wordDoc
            gDocName = nomDocument

            log.Info("MoteurWord - Mise en avant plan")
            lngHWnd = gMonWord.Run("GetHwnd")
            ClassWin32Api.SetForegroundWindow(lngHWnd)
            ClassWin32Api.BringWindowToTop(lngHWnd)

            'Temps thermomètre
            gFenThermo.Avancer(1)

            log.Info("MoteurWord - Activation document")
            wordApp.Visible = True
            wordApp.Activate()
            DisableRevisionsSecure(wordDoc)

            Telmenia.Word.WordHelper.TryActivate(wordDoc, 3)

            'Temps thermomètre
            gFenThermo.Avancer(1)

            'execution Filtre Cytenor (creation Filtre) et raccourci sauvegarde
            Telmenia.Word.WordHelper.TryRun(wordApp, "FiltreCytenor", Nothing, Nothing)
            Telmenia.Word.WordHelper.TryRun(wordApp, "WordStartCancelSave", Nothing, New Object() {nomDocument, Process.GetCurrentProcess.Id})

            gFenThermo.HideMe()

            ' Hooked only after the document is open and shown, so closes before this point are
            ' never reported through gWordEvt.
            AddHandler gMonWordManager.BeforeCloseDocument, AddressOf MoteurCloseDoc
            'Boucle d'évènement
            log.Info("MoteurWord - Boucle d'évènements")
            lBoucleDemarree = True
            BoucleEvenement()

            log.Info("MoteurWord - Nettoyage")
            KillSecure(fichier.FullName)


            Return True

        Catch ex As Exception
            log.Error("Erreur au démarrage du moteur Word.", ex)
            gFenThermo.HideMe()
            ' Example: a failure in TryOpen quits and releases Word, while a failure in KillSecure
            ' after the loop leaves Word open and only returns False.
            If wordApp IsNot Nothing AndAlso Not lBoucleDemarree Then
                Try
                    wordApp.Quit(False)
                Catch
                End Try
                Try
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wordApp)
                Catch
                End Try
                wordApp = Nothing
                wordDoc = Nothing
            End If
            Return False

        End Try
    End Function


    Protected Sub MoteurCloseDoc(ByVal manager As Telmenia.Word.WordManager, ByVal doc As Word.Document, ByRef cancel As Boolean)

        log.Info("MoteurCloseDoc")

        ' Sets Fermeture only when no event is pending, so an event that is already set is not
        ' overwritten by the close.
        If gWordEvt = enumWordEvt.Inexistant Then
            gWordEvt = enumWordEvt.Fermeture
        Else
        End If

    End Sub

    ''' <summary>
    ''' The parameter shadows the nomDocument field, so the copy's name comes from the caller and
    ''' not from the constructor.
    ''' </summary>
    Public Sub SauvegardeDocument(ByVal nomDocument As String)
        Dim mySav As IO.Stream
        Try
            gRaoTermo.ShowMe("Sauvegarde en cours...")
            ' SavOk is created before the save and SavDone after the Try, so SavDone appears even
            ' when the save fails.
            mySav = IO.File.Create("C:\Pelvimex\Authentic\exe\Evt\SavOk.txt")
            mySav.Close()
            Application.DoEvents()
            gRaoTermo.ProgressBar1.Increment(10)
            Telmenia.Word.WordHelper.TrySave(wordDoc, 3)

            gRaoTermo.ProgressBar1.Increment(10)
            ' Example: Acte12 becomes Acte12.doc, while Acte12.RTF and acte12.doc stay unchanged
            ' because the test upper-cases the name.
            If (Not nomDocument.ToUpper.EndsWith(".DOC") And Not nomDocument.ToUpper.EndsWith(".RTF")) Then nomDocument = nomDocument & ".doc"
            gRaoTermo.ProgressBar1.Increment(20)
            'Copie du document sur C:\Pelvimex\Authentic\Fichiers\
            Dim newFichier As New IO.FileInfo("C:\Pelvimex\Authentic\Fichiers\SAV_" & nomDocument)
            ' The copy is taken from the Fichiers folder by name, not from fichier, so the saved
            ' document has to sit there under that name.
            CopyFic("C:\Pelvimex\Authentic\Fichiers\" & nomDocument, newFichier.FullName)
            gRaoTermo.ProgressBar1.Increment(10)

            'buffer de 2 secondes pour laisser la copie finie et eviter le crash evenementiel
            Thread.Sleep(2000)

            ' Handlers run synchronously here, and the SAV_ copy is deleted right after they
            ' return.
            RaiseEvent SaveDocument(newFichier)

            gRaoTermo.ProgressBar1.Increment(20)

            If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\SAV_" & nomDocument) Then KillSecure("C:\Pelvimex\Authentic\Fichiers\SAV_" & nomDocument)
            gRaoTermo.ProgressBar1.Increment(20)
            gRaoTermo.HideMe()
        Catch ex As Exception
            ' On failure HideMe is skipped, and the caller learns nothing beyond the trace.
            WriteTrace(" Echec SaveWord")
            WriteTraceException(ex)
        End Try
        mySav = IO.File.Create("C:\Pelvimex\Authentic\exe\Evt\SavDone.txt")
        mySav.Close()

    End Sub

End Class
