' Entry point and shared state of the program: Main joins its command-line arguments, splits them
' on "|" into gCmdArgs, runs the one job named by the first field and returns gReturn as the exit
' code. The module-level variables are the state that the job routines and the Word, Excel and
' file-watcher handlers share: Office application and document objects, document names, counters
' and Integer flags. The handlers do little work themselves; mostly they set flags such as
' gWordEvt, gMonteFicEvt or gUpdateStyleList and note which document was involved, for the code
' that reads those flags. Each run adds an entry line and an exit line to RaoVbArg.txt, and a job
' that finishes without returning early also goes through FparamClean.
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Common.Logging
Imports Authentic.Notariat.Actes
Imports System.Text

Imports Authentic.Rao.Data
Imports Authentic.Rao.Data.IO
Imports Authentic.Data.rao
Imports System.IO

Module ModMain
    ''' <summary>
    ''' Win32 MessageBox style bit (MB_TOPMOST) that keeps the box above other windows; it is OR-ed
    ''' into the type argument of MessageBoxUser32.
    ''' </summary>
    Private Const MB_TOPMOST = &H40000

    ''' <summary>
    ''' P/Invoke declaration: the empty body is never run, and each call goes to the native
    ''' MessageBox in user32. The return value is the id of the button the user pressed.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="MessageBox")> _
    Public Function MessageBoxUser32(ByVal hWnd As Integer, ByVal text As String, _
                                ByVal caption As String, _
                                ByVal type As Integer) As Integer

    End Function

    ''' <summary>
    ''' Logger named after this module, obtained through Common.Logging.
    ''' </summary>
    Private log As ILog = LogManager.GetLogger(GetType(ModMain))


    ''' <summary>
    ''' "LAST" is the requested bible-history version; Rao passes it with gAjourBibleHisto to
    ''' HistoGetNumVersionActe before the deed is read.
    ''' </summary>
    Public gVersionBibleHisto As String = "LAST"
    ''' <summary>
    ''' Typed form of the bible-history version, set from a constant of the versions helper.
    ''' </summary>
    Public gVersionBibleHistoEx As Version = Authentic.Outils.Versions.J2_2_13
    Public gLastVersionBibleHisto As String = ""
    Public gAjourBibleHisto As Boolean = True
    Public gForcedToLastVersionHisto As Integer = 0

    ''' <summary>
    ''' Drafting window, created when the module is first used. Rao shows it once the deed is open,
    ''' and Main hides it with ?. after a MOD or RAO job.
    ''' </summary>
    Public gwNewRao As New FenNewRao


    'variable globale pour la f² de c
    Public gIsAuthenticDoc As Integer

    ''' <summary>
    ''' WithEvents lets handlers attach to this Word application's events. The before-close handlers
    ''' below keep the same signatures as the Word and Excel events.
    ''' </summary>
    Public WithEvents gMonExcel As Excel.Application
    Public gExcelDoc As Excel.WorkbookClass
    Public gAExcelWin As Excel.Window

    ''' <summary>
    ''' Excel workbook watched for its own BeforeClose event, see gMonDocExcel_WorkbookBeforeClose.
    ''' </summary>
    Public WithEvents gMonDocExcel As Excel.Workbook
    Public WithEvents gMonWord As Word.Application
    Public gMonWordManager As Authentic.Word.WordManager

    Public gProcessEnCours As Process

    ''' <summary>
    ''' Document being drafted. Outside SPROD/TPROD, FicChanged acts only on a notice whose document
    ''' name equals this document's Name.
    ''' </summary>
    Public gActe0Doc As Word.Document
    Public gActe0DocManager As Authentic.Word.DocManager
    Public gModDalvanex As Authentic.Rao.Word.ModDalvanex.ModDalvanex
    Public gActe0Win As Word.Window

    Public gMonDoc As Word.Document


    ''' <summary>
    ''' gDocName is the name the close handlers compare with. OnChangedActe and the MULTICORRES
    ''' branch of the close handler can replace it.
    ''' </summary>
    Public gDocNameOri As String
    Public gDocName As String

    Public gNumActe As String

    '#FA 01_11 20121218
    Public DansMenuIndexe As Boolean
    Public NumIndexe As Integer

    'Q 20070215, il s'agit du numéro de l'indexé actif (donc pas l'idowner)
    Public gIdIndexe As Integer
    'FQ

    Public gTabDtDoc As Integer = 0
    ''' <summary>
    ''' Integer flags that other modules use.
    ''' </summary>
    Public gGHwdWord As Integer
    Public gRecupAsBeenMade As Integer = 0
    Public gDeclencheRecup As Integer = 0

    '#FA 01_04 Pour tester la version complete
    Public gTesterAllRao As Integer = 0

    '#FA 01_04 Pour savoir si l'on passe dans le controle de CheckAllDoc dans Word
    Public gDoControl As Integer = 0

    '#FA 01_04 Pour savoir si le controle titres ... est pass?
    Public gCheckDoc As Integer = 0

    '#FA 01_04 Afin d'Ue pas faire les controles concernant un Acte de Vente lors de la cr?tion d'un Acte de Projet
    Public gPosMenuName As String
    '#FA 01_04 Afin d'aller chercher le num?o d'idxe en fonction de la position du menu dans le doc word

    Public gPosNumIdx As Integer

    ''' <summary>
    ''' Start and end times and spans available for timing measurements.
    ''' </summary>
    Public gMaDateDeb, gMaDateFin As System.DateTime
    Public gTimeSpan1, gTimeSpan2 As System.TimeSpan

    Public gMaxPartieStart As Integer

    Public gRaoInModif As Integer

    ''' <summary>
    ''' Parallel arrays: the label and the number of each index, at the same position in both.
    ''' </summary>
    Public gTabLibIdx() As String
    Public gTabNumIdx() As Integer

    Public gQuestionText As String

    Public gStrDebClause As String

    ''' <summary>
    ''' Document whose close Word requested, set by gMonWord_DocumentBeforeClose when it records a
    ''' close event.
    ''' </summary>
    Public WithEvents gCurrentDoc As Word.Document
    Public gChTous As Integer
    Public gUserTemplatesPath As Word.Template
    Public gVarOriEffPresent As Integer

    ''' <summary>
    ''' Set by Main when the first field is RAOMICEN, which is then handled as RAO.
    ''' </summary>
    Public gMicen As Boolean = False
    ''' <summary>
    ''' -1 means no remembered clause yet, even though both arrays already have one slot (index 0).
    ''' </summary>
    Public gNbMemClause As Integer = -1
    Public gTabMemNomClause(0) As String
    Public gTabMemValClause(0) As String
    ''' <summary>
    ''' Clipboard-style containers for outgoing and incoming data.
    ''' </summary>
    Public gDataObjOut As New DataObject
    Public gDataObjIn As New DataObject
    ''' <summary>
    ''' Same convention as gNbMemClause. gTabInsertNomClause is declared with upper bound -1, which
    ''' in VB makes an array of length 0.
    ''' </summary>
    Public gNbInsertClause As Integer = -1
    Public gTabInsertNomClause(-1) As String

    ''' <summary>
    ''' Long counters for accumulated times.
    ''' </summary>
    Public gTimeTot1, gTimeTot2, gTimeTot3, gTimeTot4 As Long

    '#FQ

    '#FA 05_08 20101216
    Public gRaoTermo As New FormTermo
    ''' <summary>
    ''' Progress windows; Rao shows gRaoTermo while it opens the deed, advances its bar and hides it
    ''' before showing gwNewRao.
    ''' </summary>
    Public gFenThermo As New Authentic.Windows.Forms.FenThermo

    Public gReCalculFisc As Integer = 0

    ''' <summary>
    ''' Watches for the deletion of one file in the deed's folder. OnChangedActe sets its path and
    ''' filter and re-arms it.
    ''' </summary>
    Public ActeWatcher As New System.IO.FileSystemWatcher

    '#FQ
    '#FF
    Public gTabClausePerso() As String
    ''' <summary>
    ''' Type codes for the personal clauses, at the same index as the names in gTabClausePerso.
    ''' </summary>
    Public gTabTypePerso() As Integer
    Public gNbClausePerso As Integer
    '#FQ

    Public giTypeProd As Integer = 0

    Public gCalculFiscIn As Integer

    Public gStrUser As String
    Public gStrRights As String
    Public gStrRefNat As String

    ''' <summary>
    ''' Tree-file name. The close handler checks whether it ends in \DIVNEW_1.txt or \DIVNEW_9.txt.
    ''' </summary>
    Public gArboFileName As String = ""
    Public gStrNumPre As String = ""
    Public gStrDtPre As String = ""

    Public gPreSelectName As String
    Public gPreSelectNoAsk As Integer = 0
    Public gTabPreSelect() As String
    Public gTabMenuPreSelect() As String


    ''' <summary>
    ''' Container, folder and subfolder of the deed, empty until set.
    ''' </summary>
    Public gContActe As String = ""
    Public gDosActe As String = ""
    Public gSDosActe As String = ""

    ''' <summary>
    ''' Display settings. gDocPleinEcran is set in Main from the "Ecran" configuration value.
    ''' </summary>
    Public gSpTexte As Integer = 0
    Public gRetrait As Integer = 0
    Public gPolice As Integer = 0
    Public gDocPleinEcran As Integer = 0

    ''' <summary>
    ''' Booleans giving the keep-local and drafting-in-progress state of the deed.
    ''' </summary>
    Public gConserverActeLocal As Boolean = False
    Public gRedactionEnCours As Boolean = False

    Public gNotSaveChange As Integer

    Public gDeleteAllAddinStartDoc As Integer

    Public gLastMenu As String
    Public gLastIndexe As Integer

    'Les 5 dates de signature pour le virement du cd
    Public gDatesSignatures(4) As String


    ''' <summary>
    ''' Rich text box that other routines use for RTF work.
    ''' </summary>
    Public gRtfBox As System.Windows.Forms.RichTextBox

    Public gDatesignatureVICD As String = ""

    'MD5 et Drapeaux pour controler si l'on prcesse le changement de dt correctement
    Public gMd5DtRep As String

    Public gTabVarTele() As String

    Public gNumBloc As Integer

    ''' <summary>
    ''' Each flag is 1 when this run created the matching lock file (BloqueDV, BloqueDP, BloqueDIV).
    ''' Rao deletes only the lock files whose flag is 1 when it ends, so a lock that another run
    ''' created is left in place.
    ''' </summary>
    Public gBloqueDVCreate As Integer = 0
    Public gBloqueDPCreate As Integer = 0
    Public gBloqueDIVCreate As Integer = 0

    ''' <summary>
    ''' Close and change state read elsewhere: 0 means nothing is pending, 1 is set by OnChanged, 2
    ''' means a close of the watched document was requested (its Saved state is in gDocSaved), -1
    ''' means a close of a product or annex document. The close handlers write only while it is 0,
    ''' so the first event is kept until the flag is reset.
    ''' </summary>
    Public gWordEvt As Integer = 0
    ''' <summary>
    ''' Set to 1 by OnFicChanged and to 2 by OnIEOpen.
    ''' </summary>
    Public gMonteFicEvt As Integer = 0
    Public gMonteFicMsg As Integer = 0

    ''' <summary>
    ''' Watchers whose events end in the flag handlers below.
    ''' </summary>
    Public gIEWatcher As IO.FileSystemWatcher
    Public gMonteFicWatcher As IO.FileSystemWatcher

    Public gArbor As Authentic.Rao.Arbor.Arbor = Nothing
    ''' <summary>
    ''' Starts as the provider that Main builds from gAsp. Rao replaces it with one built from the
    ''' deed read from Fparam.txt.
    ''' </summary>
    Public gRaoFileProvider As RaoFileProvider

    ''' <summary>
    ''' Data store, office and deed loaded by InitRaoDataProvider, in that order, each built from
    ''' the one before.
    ''' </summary>
    Public gEntrepot As Authentic.Data.Entrepot
    Public gEtude As Authentic.Data.Etude
    Public gActe As Authentic.Notariat.Actes.Acte

    Public gRaoAglaeProvider As RaoAglaeProvider

    ''' <summary>
    ''' Snapshot of processes kept for comparison, Nothing until filled.
    ''' </summary>
    Public gMemoProc() As Process = Nothing
    ''' <summary>
    ''' Bible, its file provider and the wait dialog. The bible and the dialog are created at module
    ''' load.
    ''' </summary>
    Public gBible As New Authentic.Rao.Bible.Bible
    Public gBibleProvider As Authentic.Rao.Bible.IBibleProvider(Of Authentic.Utile.IO.AutoRefreshFileInfo)
    Public gWaitDlg As New WaitDlg

    ''' <summary>
    ''' Historised bible folder, used with the version fields above.
    ''' </summary>
    Public gHistoBible As Authentic.Rao.Data.Bible.RepertoireBibleHistorisee

    ''' <summary>
    ''' Four parallel arrays for the dependent variables: name, state, value and id at the same
    ''' index. They start with one empty slot, so Length is 1 and not 0. FicChanged fills them once
    ''' after startup and merges them with each file's variables.
    ''' </summary>
    Public gVBATabDepNomVar(0) As String
    Public gVBATabDepEtatVar(0) As String
    Public gVBATabDepValVar(0) As String
    Public gVBATabDepIdVar(0) As String

    'S 20141201
    Public gFenRestRao As FenRestRao
    'F
    Public gRetBeforeClose As Integer

    ''' <summary>
    ''' Variable input dialog, Nothing until a routine creates it.
    ''' </summary>
    Public gwDialVar As FenSaisieVar = Nothing

    ''' <summary>
    ''' Tooltip window created at module load.
    ''' </summary>
    Public gwInfobulle As New FenInfobulle()

    Public gChargementEnCours As Boolean = False

    '0-0603
    Public gDocSaved As Integer
    '0-0603

    Public gActeIsReadOnly As Integer = 0

    Public gStartOk As Integer

    Public gMultiCorres As Integer = 0

    ''' <summary>
    ''' When True, gMonWord_DocumentBeforeClose returns at once and records no event.
    ''' </summary>
    Public gByPassDocumentBeforeClose As Boolean = False

    Public gUpdateStyleList As Integer = 0

    Public gStrDocRtf As String = ""

    '0-0036
    Public gMajDocToDo As Integer
    '0-0036
    '#FA 04_27
    Public gMajDtVar As Integer
    ''' <summary>
    ''' Works with gMajDtVar in FicChanged. When set to 1 it forces the confirmation path again even
    ''' after a first update, and that path clears it once the update is done.
    ''' </summary>
    Public gRepairMonteFic As Integer

    '#FQ

    Public gNewSumRao As Integer

    '0-0013
    Public gGlobalCrash As Integer
    '-0013

    '#Fa 
    Public gCmdNbArgs As Integer
    ''' <summary>
    ''' Fields of the command line after Main joins the arguments with spaces and splits on "|".
    ''' Spaces inside a field are kept. Arguments {"CORRES|srv", "a|b"} give {"CORRES", "srv a",
    ''' "b"}, and field 0 is the job name.
    ''' </summary>
    Public gCmdArgs() As String
    ''' <summary>
    ''' Joined command line without its outer spaces, written to RaoVbArg.txt by WriteRaoVbArg.
    ''' </summary>
    Public gCmdArgsLigne As String
    '#FQ

    Public gIsNewActe As Boolean = True

    'S 20160908
    Public gFirstApp As Integer
    Public gNbAppRun As Integer
    ''' <summary>
    ''' gNbAppRun counts running processes named RaoVB, this one included. gReturn is Main's exit
    ''' code and stays 0 unless a job sets it.
    ''' </summary>
    Public gReturn As Integer
    Public gPid As Integer
    'F

    Public gStrFparam As String

    ''' <summary>
    ''' True when Debug.txt exists in the exe folder at startup.
    ''' </summary>
    Public gDebug As Boolean = False

    ''' <summary>
    ''' Word change notice: it only raises gWordEvt to 1 and does no other work.
    ''' </summary>
    Public Sub OnChanged(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs)
        gWordEvt = 1
    End Sub

    ''' <summary>
    ''' Records the IE-open notice as gMonteFicEvt = 2.
    ''' </summary>
    Public Sub OnIEOpen(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs)
        gMonteFicEvt = 2
    End Sub

    ''' <summary>
    ''' Records a file-change notice as gMonteFicEvt = 1. FicChanged does the actual handling.
    ''' </summary>
    Public Sub OnFicChanged(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs)
        gMonteFicEvt = 1
    End Sub

    ''' <summary>
    ''' Rereads the shared variable file, except while the state is "DEMARRAGEDP" (startup) or while
    ''' WritingVarToRep is set. This keeps a change raised during the program's own write from
    ''' starting a reread.
    ''' </summary>
    Public Sub OnDtRepChanged(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs)
        If EtatDP = "DEMARRAGEDP" Then
        Else
            If WritingVarToRep Then
            Else
                ModTrace.WriteTrace("  OnDtRepChanged")

                ' Errors are only traced, so the watcher goes on raising events after a failed
                ' reread.
                Try
                    VBCGetDtRep(gpxGlo)
                Catch ex As Exception
                    ModTrace.WriteTrace("  ERREUR OnDtRepChanged : " & ex.Message)
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a notice that a file was filled in. FicToRao.txt gives the document name, a type
    ''' letter and the name of the file to read. The update goes ahead only if the document belongs
    ''' to this run. The first time (or when a repair is asked for) it asks for confirmation and
    ''' merges the dependent variables before MajDocAfterMonteFic updates the document.
    ''' </summary>
    Public Sub FicChanged()
        Dim wFic As String = ""
        Dim wFicTxt As String = ""
        Dim wTypeFic As String = ""
        Dim wFichier As String
        ' One-slot arrays; the VBGet* calls replace their contents.
        Dim wTabNomVar() As String = New String(0) {}
        Dim wTabEtatVar() As String = New String(0) {}
        Dim wTabValVar() As String = New String(0) {}
        Dim wTabIdVar() As String = New String(0) {}
        Dim j As Integer = 0

        ' A missing or unreadable FicToRao.txt leaves wFic empty, so the test further down skips
        ' all the work.
        Try

            If System.IO.File.Exists("C:\Pelvimex\Authentic\exe\Evt\FicToRao.txt") Then
                ' Opened with FileShare.ReadWrite so the read works while the writer still holds
                ' the file open.
                Dim fs As System.IO.FileStream = New System.IO.FileStream("C:\Pelvimex\Authentic\exe\Evt\FicToRao.txt", System.IO.FileMode.Open, System.IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Dim r As System.IO.StreamReader = New System.IO.StreamReader(fs)
                wFic = r.ReadLine()
                wTypeFic = r.ReadLine()
                wFicTxt = r.ReadLine()
                r.Close()
            End If
        Catch
            ModTrace.WriteTrace("Echec lecture FicToRao.txt")
        End Try

        ' SPROD/TPROD runs hold several documents, so the name must match an entry of gTabDocName
        ' among the first gNbDoc. Other runs accept only the drafted deed's name. A name with no
        ' match is cleared, which drops the notice.
        If gCmdArgs(0) = "SPROD" Or gCmdArgs(0) = "TPROD" Then
            j = -1
            For i As Integer = 0 To gNbDoc - 1
                If gTabDocName(i) IsNot Nothing Then
                    If gTabDocName(i) = wFic Then
                        j = i
                        Exit For
                    End If
                End If
            Next
            If j = -1 Then
                wFic = ""
            End If
        Else
            If wFic <> gActe0Doc.Name Then
                wFic = ""
            End If
        End If

        If wFic <> "" Then
            Try
                ' Type "B" first gets the building data, type "I" the client data. Any other
                ' letter skips both fetches but still updates the document.
                If wTypeFic = "B" Then
                    ModGlo.ImmeubleRecupFtp()
                End If
                If wTypeFic = "I" Then
                    ModGlo.ClientRecupFtp()
                End If

                '#FA 0-0016
                j = -1
                ' Finds the same document in gTabDoc, by Name, and loads its own gMajDtVar. This
                ' way the first-update state is kept per document, and it is written back through
                ' j at the end.
                If gCmdArgs(0) = "SPROD" Or gCmdArgs(0) = "TPROD" Then
                    For i As Integer = 0 To gNbDoc - 1
                        If gTabDoc(i) IsNot Nothing Then
                            If gTabDoc(i).Name = wFic Then
                                gMajDtVar = gTabMajDtVar(i)
                                j = i
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Main sets gMajDocToDo to 1, so the dependent variables are loaded from startup
                ' and from the engine once, on the first notice only.
                If gMajDocToDo = 1 Then
                    VBGetTabVarFromStartRao(gVBATabDepNomVar, gVBATabDepEtatVar, gVBATabDepValVar, gVBATabDepIdVar)
                    VBGetTabVarFromC(gVBATabDepNomVar, gVBATabDepEtatVar, gVBATabDepValVar, gVBATabDepIdVar, 1, 1)
                    gMajDocToDo = 0
                End If

                ' First update for this document (gMajDtVar = 0) or a requested repair, with
                ' dependencies present. Because the arrays start with one slot, Length > 0 holds
                ' unless a call shrank them to zero. Both sides of "And" are evaluated.
                If gVBATabDepNomVar.Length > 0 And (gMajDtVar = 0 Or gRepairMonteFic = 1) Then
                    ' If the user declines, no flag changes, so the next notice asks again.
                    If VBAffCtrlPrg() = MsgBoxResult.Yes Then
                        VBGetTabVarFromFicheC(wFicTxt, wTabNomVar, wTabEtatVar, wTabValVar, wTabIdVar)
                        ' When the file yields no variables, a single entry named after the file
                        ' is built and the engine fills it in.
                        If wTabNomVar.Length = 0 Then
                            ReDim wTabNomVar(0), wTabEtatVar(0), wTabValVar(0), wTabIdVar(0)
                            wTabNomVar(0) = wFicTxt
                            VBGetTabVarFromC(wTabNomVar, wTabEtatVar, wTabValVar, wTabIdVar, 1, 1)
                        End If
                        ' Merges the dependent variables into the file's arrays before the update,
                        ' so both sets are applied together.
                        VBConcatTabCtrlPrg(wTabNomVar, wTabEtatVar, wTabValVar, wTabIdVar, gVBATabDepNomVar, gVBATabDepEtatVar, gVBATabDepValVar, gVBATabDepIdVar)

                        MajDocAfterMonteFic(wFic, wFicTxt, wTabNomVar, wTabEtatVar, wTabValVar, wTabIdVar, 1, 0)
                        gMajDtVar = 1
                        gRepairMonteFic = 0

                    Else

                    End If
                Else
                    ' Later updates skip the confirmation and the merge, and apply only the file's
                    ' own variables.
                    VBGetTabVarFromFicheC(wFicTxt, wTabNomVar, wTabEtatVar, wTabValVar, wTabIdVar)
                    If wTabNomVar.Length = 0 Then
                        ReDim wTabNomVar(0), wTabEtatVar(0), wTabValVar(0), wTabIdVar(0)
                        wTabNomVar(0) = wFicTxt
                        VBGetTabVarFromC(wTabNomVar, wTabEtatVar, wTabValVar, wTabIdVar, 1, 1)
                    End If

                    MajDocAfterMonteFic(wFic, wFicTxt, wTabNomVar, wTabEtatVar, wTabValVar, wTabIdVar, 1, 0)

                    ' The first B_608_ variable with a state above 1 shows a single notice, and
                    ' the loop then stops. A state that CInt cannot convert throws, and the Catch
                    ' below records it.
                    For i As Integer = 0 To wTabNomVar.Length - 1
                        If wTabNomVar(i).IndexOf("B_608_") >= 0 And CInt(wTabEtatVar(i)) > 1 Then
                            Dim wMsg As New MsgRao
                            wMsg.TextMsg = "Des modifications ont été apportées aux surfaces Carrez." & vbCrLf & "Veuillez relancer la rédaction interactive."
                            wMsg.AsBtAnnul = 0
                            wMsg.AsBtNon = 0
                            wMsg.ShowDialog()
                            wMsg.Dispose()
                            Exit For
                        End If
                    Next

                    gMajDtVar = 1
                End If
                ' j stays -1 outside SPROD/TPROD, or when the document is not in gTabDoc. In that
                ' case only the global gMajDtVar is kept.
                If j > -1 Then
                    gTabMajDtVar(j) = gMajDtVar
                End If
            Catch ex As Exception
                ' FileMode.Create overwrites the file, so only the last error message is kept. It
                ' is written in code page 28591 (ISO-8859-1).
                Dim fsw As New System.IO.FileStream("C:\Pelvimex\Authentic\exe\Evt\Err_MonteFic.txt", System.IO.FileMode.Create, System.IO.FileAccess.Write)
                Dim sw As New System.IO.StreamWriter(fsw, System.Text.Encoding.GetEncoding(28591))
                sw.Write(ex.Message)
                sw.Flush()
                sw.Close()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Never cancels Word's close. It only records which document is closing, in gCurrentDoc,
    ''' gDocSaved and gWordEvt. The checks run in order and each acts only while gWordEvt is 0, so
    ''' the first match wins. A "SP_" product with giTypeProd 1 is marked 2 by the SP_ test, and the
    ''' prefix list below then leaves it alone.
    ''' </summary>
    Public Sub gMonWord_DocumentBeforeClose(ByVal Doc As Microsoft.Office.Interop.Word.Document, ByRef Cancel As Boolean)
        Try

            ' Name is read first; a COM failure here is caught and only traced.
            Dim wName As String = Doc.Name

            If gByPassDocumentBeforeClose Then
                Exit Sub
            End If

            '#SC TEST#
            ModTrace.WriteTrace(" gMonWord_DocumentBeforeClose : " & wName)
            '#FC TEST#

            If gCmdArgs Is Nothing Then
                ' Without command-line fields the mode tests below cannot be made, so nothing is
                ' recorded.
                Exit Sub
            End If

            ' Drafted document closing, either in a drafting mode (MOD, RAO, DV, DP, DIV, or a
            ' DIVNEW_1/DIVNEW_9 tree) with giTypeProd 0, or in any mode with giTypeProd 1 or 2.
            ' This is the only case that returns at once.
            If wName = gDocName And (giTypeProd = 0 And (gCmdArgs(0) = "MOD" Or gCmdArgs(0) = "RAO" Or gCmdArgs(0) = "DV" Or gCmdArgs(0) = "DP" Or ((gCmdArgs(0) = "DIV" OrElse gArboFileName.EndsWith("\DIVNEW_1.txt")) OrElse gArboFileName.EndsWith("\DIVNEW_9.txt"))) Or giTypeProd = 1 Or giTypeProd = 2) Then
                If gWordEvt = 0 Then
                    ' Saved is stored as an Integer (True becomes -1, False 0).
                    gDocSaved = CType(Doc.Saved, Integer)
                    gCurrentDoc = Doc
                    gWordEvt = 2
                    Exit Sub
                End If
            End If
            If Left(wName, 3) = "SP_" And giTypeProd = 1 Then
                If gWordEvt = 0 Then
                    gDocSaved = CType(Doc.Saved, Integer)
                    gCurrentDoc = Doc
                    gWordEvt = 2
                End If
            End If
            If Left(wName, 3) = "AV_" And giTypeProd = 2 Then
                If gWordEvt = 0 Then
                    gDocSaved = CType(Doc.Saved, Integer)
                    gCurrentDoc = Doc
                    gWordEvt = 2
                End If
            End If
            ' Product and annex documents, known by their name prefixes, are marked -1. Their
            ' Saved state is not recorded.
            If Left(wName, 3) = "AV_" Or Left(wName, 3) = "SP_" _
            Or Left(wName, 3) = "RE_" Or Left(wName, 3) = "DE_" _
            Or Left(wName, 4) = "PVI_" Or Left(wName, 4) = "PV2_" _
            Or Left(wName, 4) = "PV3_" Or Left(wName, 4) = "PV4_" _
            Or Left(wName, 4) = "INS_" Or Left(wName, 6) = "S_INS_" _
            Or Left(wName, 4) = "REN_" _
            Or Left(wName, 4) = "RGA_" Or Left(wName, 4) = "RGB_" Then
                If gWordEvt = 0 Then
                    gCurrentDoc = Doc
                    gWordEvt = -1
                End If
            End If
            ' Fallback for the drafted document in other modes. It records the Saved state but
            ' leaves gCurrentDoc unchanged.
            If wName = gDocName Then
                If gWordEvt = 0 Then
                    gDocSaved = CType(Doc.Saved, Integer)
                    gWordEvt = 2
                End If
            End If
            '0-0013
            If gCmdArgs IsNot Nothing Then
                ' In MULTICORRES, fields from index 8 on are document names. A match becomes the
                ' new gDocName.
                If gCmdArgs(0) = "MULTICORRES" Then
                    For i As Integer = 8 To gCmdArgs.Length - 1
                        If gCmdArgs(i) <> "" Then
                            If wName = gCmdArgs(i) Then
                                If gWordEvt = 0 Then
                                    gDocName = wName
                                    gDocSaved = CType(Doc.Saved, Integer)
                                    gWordEvt = 2
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            '-0013

        Catch wEx As Exception
            '#SC TEST#
            ModTrace.WriteTrace(" execption : " &
            wEx.Message)
            '#FC TEST#
        End Try

    End Sub

    ''' <summary>
    ''' The first close of the workbook named gDocName is cancelled, and the request is recorded in
    ''' the flag that Word also uses. Once gWordEvt is non-zero, later closes are not cancelled.
    ''' </summary>
    Public Sub gMonExcel_WorkbookBeforeClose(ByVal Doc As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean)
        Dim wName As String

        wName = Doc.Name

        If wName = gDocName Then
            If gWordEvt = 0 Then
                gDocSaved = CType(Doc.Saved, Integer)
                gWordEvt = 2
                Cancel = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Any close of the watched workbook is refused while no event is pending.
    ''' </summary>
    Public Sub gMonDocExcel_WorkbookBeforeClose(ByRef Cancel As Boolean)

        If gWordEvt = 0 Then
            Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Runs when the watched file is deleted. It pauses the save-cancelling macro in Word, passing
    ''' the document name and this process id. If the user agrees, it adopts Word's active document
    ''' as the deed, restarts the macro for it and re-aims the watcher.
    ''' </summary>
    Public Sub OnChangedActe(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        ModTrace.WriteTrace("OnChangedActe : Modif acte en cours")
        MsgBox(e.FullPath & e.ChangeType.ToString())
        gMonWord.Run("WordStopCancelSave", gDocName, Process.GetCurrentProcess.Id)

        If MsgBox("Vous venez de modifier l'acte en cours," & vbCrLf & "voulez vous travailler avec le document courant", vbYesNo) = MsgBoxResult.Yes Then
            MsgBox(gMonWord.ActiveDocument.Name)
            gActe0Doc = gMonWord.ActiveDocument
            gDocName = gActe0Doc.Name

            gMonWord.Run("WordStartCancelSave", gDocName, Process.GetCurrentProcess.Id)
            ' Events are turned off and the handler removed before it is added again, so one
            ' deletion never calls the handler twice.
            ActeWatcher.EnableRaisingEvents = False
            RemoveHandler ActeWatcher.Deleted, AddressOf OnChangedActe

            ActeWatcher.Path = gActe0Doc.Path
            ' Filter is "~$" followed by the name minus its first two characters: "AC_123.doc"
            ' gives "~$_123.doc".
            ActeWatcher.Filter = "~$" + CStr(gActe0Doc.Name.Substring(2))
            AddHandler ActeWatcher.Deleted, AddressOf OnChangedActe
            ActeWatcher.EnableRaisingEvents = True

        End If
    End Sub

    ''' <summary>
    ''' Order matters: the office needs the store, the deed file needs Fparam.txt and the office,
    ''' and the provider is built from the deed that was read. Rao calls this after InitGlo.
    ''' </summary>
    Public Sub InitRaoDataProvider()

        gEntrepot = New Authentic.Data.Entrepot

        Dim wFicFparam As New IO.FileInfo("C:\Pelvimex\Authentic\Fichiers\Fparam.txt")

        gEtude = New Authentic.Data.Etude(gEntrepot)
        Dim wFicActe As New Authentic.Data.Rao.Fichiers.Actes.FichierActe(wFicFparam, gEtude)

        gActe = wFicActe.Lire()

        gRaoFileProvider = RaoFileProvider.CreateWithActe(gActe)
    End Sub

    ''' <summary>
    ''' Creates the store if InitRaoDataProvider has not run yet. Returns True when a list came
    ''' back, even an empty one.
    ''' </summary>
    Public Function ChargerContacts() As Boolean

        If gEntrepot Is Nothing Then
            gEntrepot = New Authentic.Data.Entrepot
        End If

        Dim wFicContacts As New IO.FileInfo("C:\Pelvimex\Authentic\Fichiers\Contacts.txt")
        Dim wFichier As New Authentic.Data.Rao.Fichiers.Contacts.FichierContacts(wFicContacts)

        Dim wContactsCharges As List(Of Authentic.Notariat.Personnes.Contact) = wFichier.ChargerContact(gEntrepot)

        Return wContactsCharges IsNot Nothing
    End Function

    'Procédure répertoriant l'ensemble des arguments passés à RaoVB.exe
    Public Sub WriteRaoVbArg(ByVal aEnter As String)
        Dim wFic As String = ""
        Dim wTab() As String
        If System.IO.File.Exists("C:\Pelvimex\Authentic\exe\Evt\RaoVbArg.txt") Then
            Dim wStream As System.IO.Stream = System.IO.File.Open("C:\Pelvimex\Authentic\exe\Evt\RaoVbArg.txt", System.IO.FileMode.Open, System.IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Dim wReadStream As New System.IO.StreamReader(wStream)
            wFic = wReadStream.ReadToEnd()
            wReadStream.Close()
            KillSecure("C:\Pelvimex\Authentic\exe\Evt\RaoVbArg.txt")
        End If

        ' CRLF is reduced to CR, so the split on CR gives one element per line.
        wFic = wFic.Replace(vbCrLf, vbCr)
        wTab = Authentic.Utile.StringEx.Split(wFic, vbCr, StringSplitOptions.None)

        ' Time parts are not zero-padded: 9:05:03 is written as "9:5:3".
        wFic = aEnter & vbTab & Now.Hour.ToString() & ":" & Now.Minute.ToString() & ":" & Now.Second.ToString() & vbTab & "Pid=" & Process.GetCurrentProcess.Id & vbTab & "NbRun=" & gNbAppRun & vbTab & "FisrtApp=" & gFirstApp & vbTab & gCmdArgsLigne
        ' Beyond 100 old lines only the first 99 are kept. With 150 old lines the new file holds 1
        ' + 99 = 100 lines.
        If wTab.Length > 100 Then
            For j As Integer = 0 To 98
                wFic = wFic & vbCrLf & wTab(j)
            Next
        Else
            For j As Integer = 0 To wTab.Length - 1
                wFic = wFic & vbCrLf & wTab(j)
            Next
        End If


        ' FileMode.Create truncates, so the file holds exactly the text built above.
        Dim wStream1 As System.IO.Stream = System.IO.File.Open("C:\Pelvimex\Authentic\exe\Evt\RaoVbArg.txt", System.IO.FileMode.Create, System.IO.FileAccess.Write, IO.FileShare.ReadWrite)
        Dim wWriteStream As New System.IO.StreamWriter(wStream1)
        wWriteStream.Write(wFic)
        wWriteStream.Close()


    End Sub


    ''' <summary>
    ''' STAThread puts the main thread in a single-threaded apartment, which Office COM automation
    ''' and Windows Forms dialogs need. The returned Integer is the process exit code.
    ''' </summary>
    <STAThread()>
    Public Function Main(ByVal CmdArgs() As String) As Integer

        ModTrace.WriteTrace("Démarrage RAOVB")

        For Each ARG As String In CmdArgs
            ModTrace.WriteTrace("  Args :" & ARG)
        Next

        If System.IO.File.Exists("C:\Pelvimex\Authentic\exe\Debug.txt") Then
            gDebug = True
            MsgBox("Mode Debug activé.")
        End If

        gReturn = 0

        'Au cours de l'installation nous allons punir les oublieux.
        If Authentic.Windows.Installation.AuthenticInstallerTools.ControleInstallationEnCours Then
            ' Returns 0 at once while an installation is in progress.
            Return 0
        End If

        'A passer avant le Configuration.Load
        Authentic.Configuration.AppConfig.Configuration.Load()


        ' The count includes this process.
        Dim ListMatchRaoVB As Process() = Process.GetProcessesByName("RaoVB")

        ' CmdArgs(0) is the raw first argument before the "|" split, and IndexOf also matches
        ' RAOMICEN. For RAO runs that see another copy, the count is taken again after 3 seconds
        ' and that later count is used. gFirstApp becomes 1 for every RAO run.
        If CmdArgs.Length = 0 OrElse CmdArgs(0).IndexOf("SPROD") < 0 Then
            If CmdArgs IsNot Nothing Then
                If CmdArgs.Length > 0 Then
                    If CmdArgs(0).IndexOf("RAO") >= 0 Then
                        If ListMatchRaoVB.Length > 1 Then
                            System.Threading.Thread.Sleep(3000)
                            ListMatchRaoVB = Process.GetProcessesByName("RaoVB")
                        End If
                        gFirstApp = 1
                    End If
                End If
            End If
            gNbAppRun = ListMatchRaoVB.Length
        Else
            gNbAppRun = ListMatchRaoVB.Length
        End If

        'S 20160908
        Try
            ' The first line of NbMaxRao.txt is the largest allowed count, this process included.
            ' With 3 there and 3 copies running this one goes on; with 4 running it stops and
            ' returns 0. A missing file, or a read or parse error traced below, means no limit.
            If System.IO.File.Exists("C:\Pelvimex\Authentic\exe\NbMaxRao.txt") Then
                Dim gMaxAppRun As Integer
                Using rs As New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\NbMaxRao.txt")
                    gMaxAppRun = CInt(rs.ReadLine)
                End Using
                If gNbAppRun > gMaxAppRun Then
                    MsgBoxTrace("Trop de documents Authen.tic ouverts." & vbCrLf & "Veuillez refermer des actes / Produits / Correspondances avant d'ouvrir de nouveaux documents.")
                    Return 0
                End If
            End If
        Catch ex As Exception
            ModTrace.WriteTrace("ECHEC lecture NbMaxRao.txt : " & ex.Message)
        End Try
        'F

        ModAsp.InitAsp()
        ' Setup needed before the provider is built from gAsp.
        ModAspose.InitAspose()

        ModWindows.InitScalingFactor()

        ' Provider for jobs other than drafting; Rao replaces it.
        gRaoFileProvider = RaoFileProvider.Create(gAsp)

        Try
            'FA 01_06
            gNumActe = ""

            ' Flags reset for each run. gMajDocToDo = 1 makes FicChanged load the dependent
            ' variables on its first notice.
            gGlobalCrash = 0

            gMajDtVar = 0
            gMajDocToDo = 1
            gRepairMonteFic = 0


            '#FA 04_09 
            If GetAuthenticConfig("Ecran") = "0" Then
                'relevant d'aucun multi ecran               
                gDocPleinEcran = 0
            Else
                ' Any "Ecran" value other than "0", including a missing one, selects full-screen
                ' display.
                gDocPleinEcran = 1

            End If
            '#FQ

            gCmdNbArgs = 0
            ' ARG is not used below.
            Dim ARG As String
            Dim i As Integer

            If CmdArgs.Length > 0 Then

                ' The joined line starts with a space and ends with one. Substring removes both:
                ' {"RAO|a","b"} gives " RAO|a b " and then "RAO|a b".
                gCmdArgsLigne = " "
                For i = 0 To CmdArgs.Length - 1
                    gCmdArgsLigne = gCmdArgsLigne & CmdArgs(i) & " "
                Next
                gCmdArgsLigne = gCmdArgsLigne.Substring(1, gCmdArgsLigne.Length - 2)
                gCmdArgs = Authentic.Utile.StringEx.Split(gCmdArgsLigne, "|", StringSplitOptions.None)

                gCmdNbArgs = gCmdArgs.Length

                'Controle de la nouvelle interface prod suivant le fichier NewProd.txt
                gNewInterfaceProd = True
                ' The new product interface stays on unless NewProd.txt contains "0".
                If gNewInterfaceProd Then
                    If GetFic("C:\Pelvimex\authentic\exe\NewProd.txt") = "0" Then
                        gNewInterfaceProd = False
                    End If
                End If

                'Controle du correctif de la mise en fenetre des rédacteurs
                gNewUserWindowActive = IO.File.Exists("C:\Pelvimex\Authentic\exe\NewUserWindow.txt")

                ' Runs for every job, before dispatch.
                ReactivationElementsWord()
                ControleOptionsRegionales()
                CreateDirectorySecure("C:\Pelvimex\Authentic\Fichiers\")

                ' RAOMICEN is handled as RAO with gMicen set.
                If gCmdArgs(0) = "RAOMICEN" Then
                    gMicen = True
                    gCmdArgs(0) = "RAO"
                End If
                '----------TEST------------
                If gCmdArgs(0) = "CRASH" Then
                    ' CRASH and CRASHCOPIE return before the entry line is written and before
                    ' FparamClean.
                    MakeRaoTransfert(gCmdArgs(1), 0)
                    Return 0
                End If
                ' MD5 shows the hash and then goes on to the dispatch; no later test matches
                ' "MD5".
                If gCmdArgs(0) = "MD5" Then
                    MsgBox(CrypterEnMD5(gCmdArgs(1)))
                End If

                '----------TEST------------
                If gCmdArgs(0) = "CRASHCOPIE" Then
                    MakeRaoTransfert(gCmdArgs(1), 1)
                    Return 0
                End If
                ' A logging failure is traced and never stops the job.
                Try
                    WriteRaoVbArg("Entrer")
                Catch ex As Exception
                    ModTrace.WriteTrace("ECHEC WriteRaoVbArg(Entrer) : " & ex.Message)
                End Try
                ' Each following If compares field 0 with one job name, so one job runs. Jobs that
                ' return early (DIV2, BIBLEMANGUSTA, OUTLOOK, VALIDVARXML) skip FparamClean and
                ' the exit line. A missing field raises IndexOutOfRange, which the outer Catch
                ' shows.
                If gCmdArgs(0) = "MOD" Or gCmdArgs(0) = "RAO" Then

                    'a passer avant Rao pour le chargement de la config
                    Authentic.Configuration.AppConfig.Configuration.Load()

                    ' MOD and RAO reload the configuration just before Rao, so Rao reads it fresh.
                    Rao(1)

                    ModTrace.WriteTrace("fin rao")
                    gwNewRao?.Hide()
                ElseIf gCmdArgs(0) = "DIV" Then
                    Rao(1)
                End If

                If gCmdArgs(0) = "VISUACTEUI" Then
                    Dim wDos As String = gCmdArgs(1)
                    Dim wFic As String = gCmdArgs(2)
                    VisuActeUI(wDos, wFic)
                End If
                If gCmdArgs(0) = "VISUACTE" Then
                    VisuActe()
                End If
                ' SPROD and TPROD run the same routine, and its result becomes the exit code.
                If gCmdArgs(0) = "SPROD" Then
                    gReturn = SProd()
                End If
                If gCmdArgs(0) = "TPROD" Then
                    gReturn = SProd()
                End If
                If gCmdArgs(0) = "EDIFORM" Then
                    ' EDIFORM reads fields 4 and 5.
                    Dim ActeType As String = gCmdArgs(4)
                    Dim ClientType As String = gCmdArgs(5)
                    EdiForm(ActeType, ClientType)
                End If
                If gCmdArgs(0) = "EDIRELANCE" Then
                    Corres()
                End If
                If gCmdArgs(0) = "DS" Then
                    DS()
                End If
                If gCmdArgs(0) = "DP" Then
                    Rao(1)
                End If
                If gCmdArgs(0) = "DV" Then
                    Rao(1)
                End If
                If gCmdArgs(0) = "DIV2" Then
                    DivCalculateur()
                    Return 0
                End If
                If gCmdArgs(0) = "BIBLEMANGUSTA" Then
                    Dim ig As New BibleMangusta
                    ig.ShowDialog()
                    Return 0
                End If

                If gCmdArgs(0) = "CORRES" Then
                    Corres()
                End If
                If gCmdArgs(0) = "MULTICORRES" Then
                    gMultiCorres = 1
                    MultiCorres()
                End If
                If gCmdArgs(0) = "BIBLE" Then
                    Dim wTypeDoc As String = gCmdArgs(3)
                    Dim wIdxe As String = gCmdArgs(4).Trim()
                    Bible(wTypeDoc, wIdxe)
                End If

                '#FQ
                If gCmdArgs(0) = "ANAREP" Then
                    EditAnaRep()
                End If

                If gCmdArgs(0) = "VISUREP" Then
                    VisuAnaRep()
                End If

                'S 20090604
                If gCmdArgs(0) = "WORD" Then
                    Dim wNomBarrToDo As String = gCmdArgs(1)
                    Dim wDataDocList As String = gCmdArgs(3)
                    Dim wTMPFId As String = gCmdArgs(4)
                    DoWord(wNomBarrToDo, wDataDocList, wTMPFId)
                End If

                If gCmdArgs(0) = "EXCEL" Then
                    DoExcel()
                End If

                If gCmdArgs(0) = "ETATS" Then
                    ' ETATS and ETATSCLOSE run the same routine; gNotSaveChange is 0 or 1
                    ' accordingly.
                    gNotSaveChange = 0
                    DoEtats()
                End If
                '0-0603
                If gCmdArgs(0) = "ETATSCLOSE" Then
                    gNotSaveChange = 1
                    DoEtats()
                End If
                '0-0603
                If gCmdArgs(0) = "OUTLOOK" Then
                    ' Returns the routine's result directly, skipping the exit logging.
                    Return DoOutlook()
                End If
                If gCmdArgs(0) = "MAIL" Then
                    '#Fa 01_06
                    DoMail()
                    '#Fq 01_06
                End If
                If gCmdArgs(0) = "ACTEPERVALXML" Then
                    ExportPervalXml()
                End If
                If gCmdArgs(0) = "ENVOITELE" Then
                    ExportTAActeXml()
                End If
                If gCmdArgs(0) = "INTEGRESCEAU" Then
                    '#FA 2.25 01_15 20120130
                    IntegreSceau(gCmdArgs(1), gCmdArgs(2))
                    '#FQ 2.25
                End If
                If gCmdArgs(0) = "INTEGRESCEAUV2" Then
                    IntegreSceauV2(gCmdArgs(1))
                End If
                If gCmdArgs(0) = "MOULECLAUSE" Then
                    MoulineClause()
                End If
                If gCmdArgs(0) = "EDITVAR" Then
                    EditeVariable()
                End If

                If gCmdArgs(0) = "VALIDVARXML" Then
                    ' Runs on a fixed document path and returns 0.
                    ValidVarXml("", "C:\Pelvimex\Authentic\Fichiers\AC_123456.doc")
                    Return 0
                End If

                If gCmdArgs(0) = "EDITETIQ" Then
                    EditeEtiquette()
                End If
                If gCmdArgs(0) = "GENETIQ" Then
                    GenEtiquette()
                End If
                If gCmdArgs(0) = "GETETIQ" Then
                    GetEtiquetteSI()
                End If
                If gCmdArgs(0) = "EDITFACT" Then
                    EditeFacture()
                End If
                '0-0079
                If gCmdArgs(0) = "EDITFACTURES" Then
                    EditeFactures()
                End If
                '0-0079
                If gCmdArgs(0) = "FTPGETFILE" Then
                    gReturn = JavaFtpGetFile()
                End If
                If gCmdArgs(0) = "ASPGETFILE" Then
                    gReturn = JavaAspGetFile()
                End If
                If gCmdArgs(0) = "OUVREPIECEJOINTE" Then
                    Dim wNomSrv As String = gCmdArgs(1)
                    Dim wDosSrv As String = gCmdArgs(2)
                    Dim wNomPiece As String = gCmdArgs(3)
                    ' Each folder job builds its own manager from gToken, using fields 1 to 3
                    ' (server, server folder, item). Its result is converted to the exit code.
                    Dim wDossierManager As New DossierManager(gToken)
                    gReturn = CInt(wDossierManager.OuvrePieceJointe(wNomSrv, wDosSrv, wNomPiece))
                End If
                If gCmdArgs(0) = "OUVREMAIL" Then 
                    Dim wNomSrv As String = gCmdArgs(1)
                    Dim wDosSrv As String = gCmdArgs(2)
                    Dim wNomPiece As String = gCmdArgs(3)
                    Dim wDossierManager As New DossierManager(gToken)
                    gReturn = CInt(wDossierManager.OuvreMail(wNomSrv, wDosSrv, wNomPiece))
                End If
                If gCmdArgs(0) = "OUVREELEMENT" Then
                    Dim wNomSrv As String = gCmdArgs(1)
                    Dim wDosSrv As String = gCmdArgs(2)
                    Dim wNomElement As String = gCmdArgs(3)
                    Dim wDossierManager As New DossierManager(gToken)
                    gReturn = CInt(wDossierManager.OuvreElement(wNomSrv, wDosSrv, wNomElement))
                End If
                If gCmdArgs(0) = "NOTEDOSSIER" Then
                    Dim wNomSrv As String = gCmdArgs(1)
                    Dim wDosSrv As String = gCmdArgs(2)
                    Dim wNomDossier As String = gCmdArgs(3)
                    Dim wDossierManager As New DossierManager(gToken)
                    gReturn = wDossierManager.OuvreNoteDossier(wNomSrv, wDosSrv, wNomDossier)
                End If
                If gCmdArgs(0) = "OUVRE_EFF" Then
                    Dim wNomSrv As String = gCmdArgs(1)
                    Dim wDosSrv As String = gCmdArgs(2)
                    Dim wNomDossier As String = gCmdArgs(3)
                    Dim wNomFichier As String = gCmdArgs(4)
                    Dim wDossierManager As New DossierManager(gToken)
                    wDossierManager.OuvreOriEff("EFF", wNomSrv, wDosSrv, wNomDossier, wNomFichier)
                End If
                If gCmdArgs(0) = "OUVRE_ORI" Then
                    Dim wNomSrv As String = gCmdArgs(1)
                    Dim wDosSrv As String = gCmdArgs(2)
                    Dim wNomDossier As String = gCmdArgs(3)
                    Dim wNomFichier As String = gCmdArgs(4)
                    Dim wDossierManager As New DossierManager(gToken)
                    wDossierManager.OuvreOriEff("ORI", wNomSrv, wDosSrv, wNomDossier, wNomFichier)
                End If
                If gCmdArgs(0) = "OUVRE_CORRES" Then 'Original
                    Dim wNomSrv As String = gCmdArgs(1)
                    Dim wDosSrv As String = gCmdArgs(2)
                    Dim wType As String = gCmdArgs(3)
                    OuvreCorresUi(wNomSrv, wDosSrv, wType)
                End If
                If gCmdArgs(0) = "FILTREDOC" Then
                    'FTR|RaoVB V1.0 est ouvert
                    'TYP|Cliquer sur le bouton "Oui" pour tuer immédiatement le processus,
                    'ou sur le bouton "Non" pour tenter tout de même de forcer la fermeture(non conseillé).
                    'TIT|
                    Dim wTitre As String = gCmdArgs(4)
                    ' Field 4 is the window title that FiltreDoc receives.
                    gReturn = FiltreDoc(wTitre)
                End If
                If gCmdArgs(0) = "SELECTFICHIER" Then
                    SelectFichier()
                End If
                If gCmdArgs(0) = "EXPORTACTETXT" Then
                    gReturn = ExportActeTxt()
                End If
                If gCmdArgs(0) = "ENVOITELEPDF" Then
                    ExportActePdf()
                End If
                If gCmdArgs(0) = "VARACTE" Then
                    VarActe()
                End If
                If gCmdArgs(0) = "EDITMENTION" Then
                    gReturn = EditMention()
                End If
                If gCmdArgs(0) = "TOCLIPBOARD" Then
                    gReturn = ToClipboard(gCmdArgs(1))
                End If
                If gCmdArgs(0) = "OPENDOCWORD" Then
                    gReturn = OpenDocWord(gCmdArgs(1))

                End If
                If gCmdArgs(0) = "OPENDOCWORDPAD" Then
                    gReturn = OpenDocWordPad(gCmdArgs(1))
                End If
                If gCmdArgs(0) = "OPENDOCNOTEPAD" Then
                    gReturn = OpenDocNotePad(gCmdArgs(1))
                End If
                If gCmdArgs(0) = "CONVGEOMETRE" Then
                    gReturn = ConvGeometre()
                End If
                If gCmdArgs(0) = "TEST" Then
                    gReturn = ModXml.Test()
                End If
                If gCmdArgs(0) = "ASPOSE" Then
                    ModAspose.Test()
                End If
                ' Runs after every job that did not return early.
                FparamClean()
                Try
                    WriteRaoVbArg("Sortir")
                Catch ex As Exception
                    ModTrace.WriteTrace("ECHEC WriteRaoVbArg(Sortir) : " & ex.Message)
                End Try
            Else
                ' Without arguments the program only shows a message and returns 0.
                MsgBox("RaoVB Ok")
            End If
        Catch ex As Exception
            ' Any uncaught error in the dispatch is shown with its source and stack. gReturn keeps
            ' whatever value it had reached.
            MsgBoxTrace(ex.Message & vbCrLf & ex.Source & vbCrLf & ex.StackTrace, , "Rédaction interactive")
        End Try
        'FQ
        ModTrace.WriteTrace("gReturn : " & gReturn)
        Return gReturn
        '#FQ
    End Function


    ''' <summary>
    ''' Scans every process for the id. Returns "" when no process has it, and
    ''' Process.MainWindowTitle is also "" for a process with no main window.
    ''' </summary>
    Public Function GetTitleProcessId(ByVal pPid As Integer) As String
        Dim wProc() As Process = Process.GetProcesses

        For i As Integer = 0 To wProc.Length - 1
            If wProc(i).Id = pPid Then
                Return wProc(i).MainWindowTitle
            End If
        Next

        Return ""
    End Function


    ''' <summary>
    ''' True only when the engine gives the local working file name and that file is missing. Any
    ''' exception gives False.
    ''' </summary>
    Public Function DoRepairDtVar() As Boolean

        Try
            Dim wFichierTravail As String
            Dim i As Integer = VBGetNameLocal(wFichierTravail, gpxGlo, 23)
            If IO.File.Exists(wFichierTravail) = False Then
                ModTrace.WriteTrace(" Réparation dtvar " & wFichierTravail)
                Return True
            End If
        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Allocates a 256-byte ANSI buffer of NULs in COM task memory and passes 255 as its capacity,
    ''' leaving room for the terminator. The engine writes the tree-file path into it; the text is
    ''' read back and the buffer freed. Product types (giTypeProd not 0) also pass field 4 as a
    ''' number. The result is the file name without folder or extension: "...\ACTE_7.txt" gives
    ''' "ACTE_7".
    ''' </summary>
    Public Function GetNature() As String
        Dim wLgLOc As Integer = 255
        Dim wStrGetValue As IntPtr = System.Runtime.InteropServices.Marshal.StringToCoTaskMemAnsi(StrDup(256, Chr(0)))
        Dim wRet As Integer
        Dim wNomFic As String

        If giTypeProd = 0 Then
            wRet = VBCGetArboFileName(gpxGlo, wStrGetValue, wLgLOc, giTypeProd, 0)
        Else
            wRet = VBCGetArboFileName(gpxGlo, wStrGetValue, wLgLOc, giTypeProd, CInt(gCmdArgs(4)))
        End If

        wNomFic = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(wStrGetValue)

        If Not wStrGetValue.Equals(System.IntPtr.Zero) Then
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(wStrGetValue)
        End If

        wNomFic = IO.Path.GetFileNameWithoutExtension(wNomFic)

        '0-0103
        Return wNomFic
        '0-0103
    End Function

    ''' <summary>
    ''' All three window states are handled with no action.
    ''' </summary>
    Public Sub gMonWord_WindowSize(ByVal Doc As Microsoft.Office.Interop.Word.Document, ByVal Wn As Microsoft.Office.Interop.Word.Window)
        Select Case Wn.WindowState
            Case Word.WdWindowState.wdWindowStateMaximize

            Case Word.WdWindowState.wdWindowStateMinimize

            Case Word.WdWindowState.wdWindowStateNormal

        End Select
    End Sub

    ''' <summary>
    ''' Only raises gUpdateStyleList; the style update is done by whatever reads that flag.
    ''' </summary>
    Public Sub gMonWord_WindowSelectionChange(ByVal Sel As Microsoft.Office.Interop.Word.Selection)

        'Cette déclaration assez pauvre permet b-ord de déclencher la procédure
        'ensuite cette même procédure va prendre en la main l'exécution du script
        '!#Attention à bloquer les autres processus !#
        gUpdateStyleList = 1

    End Sub


    ''' <summary>
    ''' RAO, MOD, DIV, DP, DV: drafts the deed of Fparam.txt (aiRao is the tab LitParam and InitGlo
    ''' read). Reads the deed (its parameters, the office's, dossier's and deed's files, the tree and
    ''' the answers recorded), opens it in Word, read-only when it is signed or locked (argument 1),
    ''' shows the drafting window once the engine holds it, and answers Word's requests until the
    ''' deed is closed (GereFermetureActe). Private: a module member named Rao would hide the
    ''' Authentic.Rao namespace from the other modules.
    ''' </summary>
    Private Sub Rao(ByVal aiRao As Integer)
        ' Marks the product interface as "RAO" and shows the progress window before the slow
        ' loading steps.
        WriteTrace("Rao")
        gNewInterfaceType = "RAO"
        gRaoTermo.ShowMe("Ouverture de l'acte...")

        ' Parameters are read into the global engine context before InitGlo and the data provider
        ' use them.
        LitParam(gpxGlo, aiRao)
        InitGlo(aiRao)
        InitRaoDataProvider()
        HistoGetNumVersionActe(gAjourBibleHisto, gVersionBibleHisto)
        VBInitRtf()
        DocRecupFtp()
        ' After DocRecupFtp: a deed another user holds may have been switched to "BLOCAGE".
        VBGetActeSigne()
        ' A signed deed is opened read-only.
        gActeIsReadOnly = gIsActeSigne
        ArborRecupFtp()
        GetArboFileName()
        ' The engine context is allocated with the product type and, for products, the index taken
        ' from field 4. CDeAlloc at the end releases it.
        CAllocInit(gpxRao, gpxGlo, giTypeProd, If(giTypeProd = 0, 0, CInt(gCmdArgs(4))), gNewSumRao)
        RaoRecupFtp()
        InitTabClausePerso()
        ' Calculation files are optional: a failure is traced and drafting goes on without them.
        Try
            CalculFiscRecupFtp()
            ChargeFicCalcul()
        Catch ex As Exception
            WriteTrace("Rao : fichiers de calcul absents " & ex.Message)
        End Try
        ' Two increments of 30 move the bar through the loading and the opening of the deed.
        gRaoTermo.ProgressBar1.Increment(30)

        OuvrirActeRao()
        gRaoTermo.ProgressBar1.Increment(30)

        ' Entry checks, file-change monitoring and key variables apply only to unsigned deeds.
        If gIsActeSigne = 0 Then
            NewVBCtrlEntreeActe(gNewSumRao)
            StartMonteFic(gDocName, gSProdList, 1)
            Try
                ChargerVarCleDP()
                ChargerVarCleDiv()
            Catch ex As Exception
                WriteTrace("Rao : variables clés " & ex.Message)
            End Try
        End If

        ' The drafting window appears only after the deed is open and the progress window is
        ' hidden.
        gRaoTermo.HideMe()
        gwNewRao.Show()
        If gNewUserWindowActive Then NewActiveHiddenWindow()
        VBCtrlRao()

        ' Blocks until the deed is closed; everything below is cleanup.
        DoLoopRao()

        ' Monitoring stops before the locks and the engine context are released.
        StopMonteFic()
        ' The locks of the donation and divorce programs this run took are given back.
        If gBloqueDPCreate = 1 Then KillSecure(cStrPathAFTP & "\exe\Evt\BloqueDP.txt")
        If gBloqueDVCreate = 1 Then KillSecure("C:\Pelvimex\Authentic\exe\Evt\BloqueDV.txt")
        If gBloqueDIVCreate = 1 Then KillSecure("C:\Pelvimex\Authentic\exe\Evt\BloqueDIV.txt")
        ' Releases the context from CAllocInit, then the globals set up by InitGlo.
        CDeAlloc(gpxRao)
        DeInitGlo()
        Try
            ' Word is closed without saving only when no documents are left open in it. A close
            ' failure is only traced.
            If gMonWord.Documents.Count = 0 Then CType(gMonWord, Microsoft.Office.Interop.Word._Application).Quit(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
        Catch ex As Exception
            WriteTrace("Rao : fermeture de Word " & ex.Message)
        End Try
    End Sub

End Module
