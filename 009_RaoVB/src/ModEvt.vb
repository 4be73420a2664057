' Handles commands that the Word side writes into WordToRao.txt, and keeps an act document's
' variables and inserted blocks in step with server files. GereEvt reads the command and the
' target document name, checks the name against the open act, and dispatches to saving, pasting,
' variable refresh, clause insertion or navigation in the gwNewRao window. The variable routines
' share one pattern: they read parallel name/state/value/date arrays from the document, fill them
' through VBGetTabVarFromC, and write them back with MajDocAfterMonteFic. Origin-of-property,
' relative-effect and furniture blocks are downloaded as RTF or CSV into the local Fichiers folder
' and cleaned of links, fields, hidden text and comments. They are then either returned as
' header-less RTF strings for splicing, or merged into a RichTextFormat object. Module-level flags
' such as gWordEvt, gIsAuthenticDoc and gConserverActeLocal decide which of these paths run.
Imports System.IO
Imports System.Threading
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices
Imports Authentic.Rao.Outils
Imports Authentic.Utile
Imports Authentic.Utile.Design
Imports Authentic.Windows.Forms
Imports Authentic.Windows.Forms.DevExpressEx.Rao.Data.Aglae
Imports Authentic.Windows.Forms.DevExpressEx.Rao.Data.Aglae.Bible
Imports Authentic.Rao.Bible
Imports Authentic.Rao.Data.IO.Bible.Text.RichText.Dalvanex
Imports Authentic.Rao.Aglae.Data.IO.Bible.Text.RichText.Dalvanex
Imports Authentic.Rao.Aglae.Text.RichText
Imports Authentic.Rao.Text.RichText
Imports Authentic.Rao.Aglae.Actes
Imports Common.Logging
Imports System.Text.RegularExpressions

Partial Module ModEvt

    ''' <summary>
    ''' Clause-editing window shared by every EDITERCLAUSE event. It is built on first use and reset
    ''' to Nothing when it closes, so the next event creates a fresh one.
    ''' </summary>
    Private _frmEditerClause As SingleControlDialog(Of BibleConsolideeFrtControl)
    Private log As ILog = LogManager.GetLogger(GetType(ModEvt))
    ''' <summary>
    ''' Cached page-number format read from the document variable :S_73.1. The value -1 means it has
    ''' not been read yet, and FormatNbPages fills it on first access.
    ''' </summary>
    Private gFormatNbPages As Integer = -1

    ''' <summary>
    ''' Refreshes every variable whose name contains B_800, B_900 or V_700. The first two are
    ''' rebuilt from downloaded ORI/EFF RTF files, and V_700 from the furniture CSV. A B_800/B_900
    ''' entry is queued only when the MD5 of the downloaded text differs from the one stored for
    ''' this document and the rebuilt text is not empty. An aMajAddLien of 1 bypasses both tests and
    ''' forces every matching variable through.
    ''' </summary>
    Public Sub MajOriEff(ByVal aDocWord As Word.Document, ByVal aMajAddLien As Integer)

        WriteTrace("  MajOriEff")
        Dim i, j As Integer
        Dim lVarLue, lVarOri As String
        Dim lVarLueTo As String
        Dim lVarOriTo As String
        ' The four result arrays start empty, so UBound returns -1 and the first append lands at
        ' index 0.
        Dim lVarOriNom() As String = New String() {}
        Dim lVarOriIdx() As String = New String() {}
        Dim lVarOriVal() As String = New String() {}
        Dim lVarOriDat() As String = New String() {}
        Dim lTabVarLue(0) As String
        Dim lValVar(0), lIdxVar(0), lTypeVar(0) As String
        Dim lNbVarLue As Integer
        Dim lTabVarToNom(0) As String
        Dim lTabVarToVal(0) As String
        Dim lTabVarToIdx(0) As String
        Dim lTabVarToDat(0) As String
        Dim lNbVarTo, lIncr As Integer
        Dim lMd5Ori, lMd5FicOri, lMd5Eff As String

        'Récupération des origines de propriété et des effets relatifs
        lTabVarLue(0) = ""
        ' The loop below treats lTabVarLue as the document's variable-name list once this call
        ' returns, with one entry per variable.
        VarEffOriFromDoc("", aDocWord.Name, lTabVarLue, lValVar, lIdxVar, lTypeVar)

        ' With the single seeded element and no variables added, i is 0 and the loop runs once
        ' over "", which matches no code.
        i = UBound(lTabVarLue)

        If i >= 0 Then
            'parcours des variables du documents pour ne garder que les origines et les effets relatifs
            lNbVarTo = 0
            For j = 0 To i
                lVarLue = lTabVarLue(j)
                ' IndexOf must be greater than 0, so the code has to follow at least one
                ' character: "XB_800.2" matches but "B_800.2" does not. Names are stored with a
                ' leading ':' because later steps read the character after it (index 1) as the
                ' class.
                If lVarLue.IndexOf("B_800") > 0 Then
                    lNbVarTo = lNbVarTo + 1
                    ReDim Preserve lTabVarToNom(lNbVarTo - 1)
                    ReDim Preserve lTabVarToVal(lNbVarTo - 1)
                    ReDim Preserve lTabVarToIdx(lNbVarTo - 1)
                    ReDim Preserve lTabVarToDat(lNbVarTo - 1)
                    If lVarLue.Substring(0, 1) <> ":" Then
                        lTabVarToNom(lNbVarTo - 1) = ":" + lVarLue
                    Else
                        lTabVarToNom(lNbVarTo - 1) = lVarLue
                    End If
                End If

                ' The three tests are not exclusive, so a name containing two codes is added
                ' twice.
                If lVarLue.IndexOf("B_900") > 0 Then
                    lNbVarTo = lNbVarTo + 1
                    ReDim Preserve lTabVarToNom(lNbVarTo - 1)
                    ReDim Preserve lTabVarToVal(lNbVarTo - 1)
                    ReDim Preserve lTabVarToIdx(lNbVarTo - 1)
                    ReDim Preserve lTabVarToDat(lNbVarTo - 1)
                    If lVarLue.Substring(0, 1) <> ":" Then
                        lTabVarToNom(lNbVarTo - 1) = ":" + lVarLue
                    Else
                        lTabVarToNom(lNbVarTo - 1) = lVarLue
                    End If
                End If

                If lVarLue.IndexOf("V_700") > 0 Then
                    lNbVarTo = lNbVarTo + 1
                    ReDim Preserve lTabVarToNom(lNbVarTo - 1)
                    ReDim Preserve lTabVarToVal(lNbVarTo - 1)
                    ReDim Preserve lTabVarToIdx(lNbVarTo - 1)
                    ReDim Preserve lTabVarToDat(lNbVarTo - 1)
                    If lVarLue.Substring(0, 1) <> ":" Then
                        lTabVarToNom(lNbVarTo - 1) = ":" + lVarLue
                    Else
                        lTabVarToNom(lNbVarTo - 1) = lVarLue
                    End If
                End If
            Next

            ' Nothing is downloaded or fetched unless at least one matching variable was found.
            If lNbVarTo > 0 Then

                'Récupération des valeurs des origines de propriété et des effets relatifs
                Md5RecupFtp()
                ' Fills the value, index and date arrays in parallel with lTabVarToNom. Entries 2
                ' and 3 of each row become the fallback value and the id passed to
                ' GetVarOri/GetVarEff.
                VBGetTabVarFromC(lTabVarToNom, lTabVarToVal, lTabVarToIdx, lTabVarToDat, 1, 0)

                ' i continues from the end of lVarOriNom, which is still -1 here, so appended
                ' entries start at index 0.
                i = UBound(lVarOriNom)
                'parcours des variables du documents pour ne garder que les origines et les effets relatifs

                For j = 0 To lNbVarTo - 1
                    lVarLueTo = lTabVarToNom(j)
                    ' Takes the suffix from the first '.', so ":XB_800.2" gives ".2". Every name
                    ' handled here is expected to contain a '.'.
                    lVarOriTo = lVarLueTo.Substring(lVarLueTo.IndexOf("."))
                    If lVarLueTo.IndexOf("B_800") > 0 Then
                        ' The class is the single character after ':' ('X' in ":XB_800.2").
                        ' lMd5Ori comes back ByRef with the hash of the downloaded text's plain
                        ' content.
                        lVarOri = GetVarOri(lTabVarToIdx(j), lVarLueTo(1), lTabVarToDat(j), lVarOriTo, lMd5Ori)
                        ' The key mirrors the downloaded file name. For a document named Acte.doc,
                        ' class X, id 12 and suffix ".2", the key is "Acte.doc_ORIX_12.2" for the
                        ' file "ORIX_12.2.rtf".
                        lMd5FicOri = GetFicMd5Val(aDocWord.Name & "_ORI" & lVarLueTo(1) & "_" & lTabVarToDat(j) & lVarOriTo)
                        If lMd5Ori <> lMd5FicOri Or aMajAddLien = 1 Then
                            If lVarOri <> "" Or aMajAddLien = 1 Then
                                ReDim Preserve lVarOriNom(i + 1)
                                ReDim Preserve lVarOriIdx(i + 1)
                                ReDim Preserve lVarOriVal(i + 1)
                                ReDim Preserve lVarOriDat(i + 1)
                                ' The leading ':' added earlier is stripped again for B_800
                                ' entries. State 2 is the value every entry updated in this module
                                ' receives.
                                lVarOriNom(i + 1) = lVarLueTo.Substring(1)
                                lVarOriIdx(i + 1) = 2
                                lVarOriVal(i + 1) = lVarOri
                                lVarOriDat(i + 1) = lTabVarToDat(j)
                                i = i + 1
                            End If
                        End If
                    End If
                    If lVarLueTo.IndexOf("B_900") > 0 Then
                        lVarOri = GetVarEff(lTabVarToIdx(j), lVarLueTo(1), lTabVarToDat(j), lVarOriTo, lMd5Eff)
                        ' Same key scheme as for origins, with "_EFF" in place of "_ORI".
                        Dim lMd5FicEff As String = GetFicMd5Val(aDocWord.Name & "_EFF" & lVarLueTo(1) & "_" & lTabVarToDat(j) & lVarOriTo)
                        If lMd5Eff <> lMd5FicEff Or aMajAddLien = 1 Then
                            If lVarOri <> "" Or aMajAddLien = 1 Then
                                ReDim Preserve lVarOriNom(i + 1)
                                ReDim Preserve lVarOriIdx(i + 1)
                                ReDim Preserve lVarOriVal(i + 1)
                                ReDim Preserve lVarOriDat(i + 1)
                                lVarOriNom(i + 1) = lVarLueTo.Substring(1)
                                lVarOriIdx(i + 1) = 2
                                lVarOriVal(i + 1) = lVarOri
                                lVarOriDat(i + 1) = lTabVarToDat(j)
                                i = i + 1
                            End If
                        End If
                    End If
                    If lVarLueTo.IndexOf("V_700") > 0 Then
                        ' The furniture table has no MD5 check and is rebuilt for each V_700
                        ' variable. On failure GetVarMobilier returns "---", which is non-empty
                        ' and is therefore written into the document.
                        lVarOri = GetVarMobilier()
                        If lVarOri <> "" Or aMajAddLien = 1 Then
                            ReDim Preserve lVarOriNom(i + 1)
                            ReDim Preserve lVarOriIdx(i + 1)
                            ReDim Preserve lVarOriVal(i + 1)
                            ReDim Preserve lVarOriDat(i + 1)
                            ' Unlike the B_800/B_900 branches, the V_700 name keeps its leading
                            ' ':'.
                            lVarOriNom(i + 1) = lVarLueTo
                            lVarOriIdx(i + 1) = 2
                            lVarOriVal(i + 1) = lVarOri
                            lVarOriDat(i + 1) = lTabVarToDat(j)
                            i = i + 1
                        End If
                    End If
                Next
            End If
        End If

        'Maj des origines de propriété et des effets relatifs dans le doc RAO
        i = UBound(lVarOriNom)
        ' The document is written only when at least one entry was queued. The cursor is then sent
        ' back to the top of the story.
        If i >= 0 Then
            MajDocAfterMonteFic(aDocWord.Name, "", lVarOriNom, lVarOriIdx, lVarOriVal, lVarOriDat, 1, aMajAddLien)
            ModMain.gMonWord.Selection.HomeKey(Word.WdUnits.wdStory, Word.WdMovementType.wdMove)
        End If
    End Sub

    ''' <summary>
    ''' Runs two passes on the main act document gActe0Doc. First it writes back the variables
    ''' listed by VBGetTabVarFromStartRao with the states returned by VBGetTabVarFromC. Then it
    ''' re-reads the document's own variables, fetches them again and writes them back with every
    ''' state forced to 2.
    ''' </summary>
    Public Sub MajVarDeuxPoint()

        ' mise à jour du document rao (fichier d'écriture non à jour)
        WriteTrace("  MajVarDeuxPoint")
        Dim i, j As Integer
        Dim lTabNomVar(0), lTabEtaVar(0), lTabValVar(0), lTabDatVar(0) As String
        ' Fills the four arrays in parallel. An empty result leaves UBound at -1 and skips the
        ' first pass.
        VBGetTabVarFromStartRao(lTabNomVar, lTabEtaVar, lTabValVar, lTabDatVar)

        i = UBound(lTabNomVar)
        If i >= 0 Then
            VBGetTabVarFromC(lTabNomVar, lTabEtaVar, lTabValVar, lTabDatVar, 1, 1)
            MajDocAfterMonteFic(ModMain.gActe0Doc.Name, "", lTabNomVar, lTabEtaVar, lTabValVar, lTabDatVar, 1, 0)
        End If


        'on remet les variables dans le document en cours ( : )
        Try
            ' The same four arrays are reused, so their contents from the first pass are replaced
            ' by the document's current list.
            VarFromDoc(ModMain.gActe0Doc.Name, lTabNomVar, lTabEtaVar, lTabValVar, lTabDatVar)
            VBGetTabVarFromC(lTabNomVar, lTabEtaVar, lTabValVar, lTabDatVar, 1, 1)
            ' Every entry is set to state 2, as the other update paths in this module do, so
            ' MajDocAfterMonteFic rewrites all of them. Any error in this second pass is
            ' swallowed, so the first pass's update stays in place.
            For j = 0 To UBound(lTabEtaVar)
                lTabEtaVar(j) = 2
            Next
            MajDocAfterMonteFic(ModMain.gActe0Doc.Name, "", lTabNomVar, lTabEtaVar, lTabValVar, lTabDatVar, 1, 0)
        Catch
        End Try
    End Sub

    '__________________________________________________________________________
    'Définition  
    '   Fonction qui récupère la variable d'origine à partir de sa variable effective
    'Principe
    '   Il suffit lit les 2 caractères particuliers qui correspondent au début
    '   du texte de la variable d'origine dans le document effectif et on va les  
    '   chercher dans authentic page web
    Public Function GetVarOri(ByVal aValVar As String, ByVal aClasse As String, ByVal aIdVar As String, _
                ByVal aStrIdx As String, Optional ByRef aMd5 As String = "") As String

        ' Builds a header-less RTF fragment that the caller can splice into a document. The result
        ' is "" when the act is kept locally, when no closing group is found, or when cleaning
        ' throws. When the file is missing or empty, aValVar is returned unchanged. aMd5 receives
        ' the hash of the plain text so that MajOriEff can compare it with the stored value.
        WriteTrace("  GetVarOri")
        Dim lTxtOri As String
        Dim lVarOri As String
        Dim lNomFic, lValNom As String
        Dim lTailleVarOri As Integer
        Dim lValNomEx As String
        Dim lFin As New RichTextBox

        lValNom = aValVar
        ' Example: class "X", id "12" and suffix ".2" give "ORIX_12.2.rtf". Here no '.' is
        ' inserted, so the suffix must bring its own dot.
        lNomFic = "ORI" & aClasse & "_" & aIdVar & aStrIdx & ".rtf"

        ' With local conservation on, nothing is downloaded. The empty result then reaches the
        ' document only when MajOriEff forces it with aMajAddLien = 1.
        If gConserverActeLocal = False Then
            SDosFileRecupFtp(lNomFic)
        Else
            WriteTrace("Conservation " & lNomFic & " Local")
            Return ""
        End If
        ' SDosFileRecupFtp is expected to place the download in this fixed local folder, which
        ' every routine here reads from.
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\" & lNomFic) = True Then
            Dim lStreamInput As New StreamReader("C:\Pelvimex\Authentic\Fichiers\" & lNomFic) 'lecture 
            lTxtOri = lStreamInput.ReadToEnd
            lStreamInput.Close()
            If lTxtOri <> "" Then
                ' The RichTextBox reduces the RTF to plain text, so the hash changes with the
                ' wording and not with formatting codes.
                lFin.Rtf = lTxtOri
                aMd5 = CrypterEnMD5String(lFin.Text)
                Try
                    lTxtOri = MoulRtf(lTxtOri) ' pour mettre le texte au propre sans le \par des autres variables
                    ' FinSequenceRtf from offset 0 locates the end of the first group. Everything
                    ' after that closing brace is dropped, and -1 means no complete group exists.
                    Dim lPosSEq As Integer = FinSequenceRtf(lTxtOri, 0)
                    If lPosSEq = -1 Then
                        lValNom = ""
                        Return lValNom
                    End If

                    lTxtOri = lTxtOri.Substring(0, lPosSEq + 1)
                    lTxtOri = RemoveHyperlinkRtf(lTxtOri, 0)
                    lTxtOri = RemoveFieldRtf(lTxtOri, 0)
                    lTxtOri = RemoveHiddenRtf(lTxtOri, 0)
                    lTxtOri = RemoveAllCommentRtf(lTxtOri)
                    lTxtOri = RtfRemoveRcFin(lTxtOri)
                    ' Recolours default-colour runs to index 2, the same index that the paste
                    ' routines strip from clipboard content.
                    lTxtOri = lTxtOri.Replace("\cf0", "\cf2")
                    ' The RTF header is removed so the fragment can sit inside an existing
                    ' document.
                    lValNom = RemoveHeadRtf(lTxtOri)

                    ' Adds a hidden group of two spaces in colour 2 after the block.
                    lValNom = lValNom & "{\v\cf2\insrsid9646666\charrsid16717610  }"

                Catch
                    lValNom = ""
                End Try


            End If

            Try
            Catch
            End Try
        End If
        Return lValNom
    End Function

    Public Function MergeOriginePropriete(ByVal rtf As Authentic.Rao.IO.Text.RichText.RichTextFormat, ByVal cls As String, ByVal idImm As String, ByVal idx As String) As Boolean

        ' Downloads and cleans an ORI file the same way GetVarOri does, but merges the result into
        ' rtf's document object instead of returning a string. There is no \cf0 recolouring and no
        ' hidden trailer. The result is True only after a successful merge; an absent file, an
        ' empty read or an error gives False.
        WriteTrace("  MergeOriginePropriete")
        Try
            Dim lTxtOri As String
            Dim lVarOri As String
            Dim lNomFic As String
            Dim lFin As New RichTextBox

            ' Unlike GetVarOri, a '.' is placed between id and index: cls "X", idImm "12" and idx
            ' "2" give "ORIX_12.2.rtf".
            lNomFic = "ORI" & cls & "_" & idImm & "." & idx & ".rtf"
            If gConserverActeLocal = False Then
                SDosFileRecupFtp(lNomFic)
            Else
                WriteTrace("Conservation " & lNomFic & " Local")
                Return False
            End If
            If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\" & lNomFic) = True Then
                Dim lStreamInput As New StreamReader("C:\Pelvimex\Authentic\Fichiers\" & lNomFic) 'lecture 
                lTxtOri = lStreamInput.ReadToEnd()
                lStreamInput.Close()
                If lTxtOri <> "" Then
                    lFin.Rtf = lTxtOri
                    Try

                        lTxtOri = MoulRtf(lTxtOri) ' pour mettre le texte au propre sans le \par des autres variables
                        Dim lPosSEq As Integer = FinSequenceRtf(lTxtOri, 0)
                        If lPosSEq = -1 Then
                            Return False
                        End If
                        lTxtOri = lTxtOri.Substring(0, lPosSEq + 1)
                        lTxtOri = RemoveHyperlinkRtf(lTxtOri, 0)
                        lTxtOri = RemoveFieldRtf(lTxtOri, 0)
                        lTxtOri = RemoveHiddenRtf(lTxtOri, 0)
                        lTxtOri = RemoveAllCommentRtf(lTxtOri)
                        lTxtOri = RtfRemoveRcFin(lTxtOri)

                        ' When the debugging flag is set, the cleaned RTF is written to c:\temp
                        ' under the same file name so it can be inspected.
                        If Developpeur.swalle.IsDebugging Then
                            Dim fiDeb As New FileInfo("c:\temp\" & lNomFic)
                            fiDeb.SetContent(lTxtOri, False)
                        End If

                        Dim srOr As New StringReader(lTxtOri)
                        ' The cleaned string is parsed into its own RichTextFormat, and its
                        ' document is appended to the caller's.
                        Dim rtfOr As New Authentic.Rao.IO.Text.RichText.RichTextFormat(srOr)
                        rtf.Document.Merge(rtfOr.Document)

                        Return True

                    Catch ex As Exception

                        ' The user sees this message only for errors raised while cleaning,
                        ' parsing or merging. Errors in the download or the file read fall to the
                        ' outer Catch and return False silently.
                        MsgRao.ShowOk("Des erreurs se sont produites durant l'insertion de l'origine de propriété.")
                        Return False
                    End Try

                End If

                Try
                Catch
                End Try
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function GetVarMobilier() As String

        ' Builds the furniture table as RTF text from three template files and the downloaded
        ' mobilier.csv. The start template comes first. Each data line then fills the row
        ' template, with XXX replaced by the label and YYY by the amount. The line labelled TOTAL
        ' fills the end template, with ZZZ replaced by its amount. Any exception produces "---".
        WriteTrace("  GetVarMobilier")
        Dim i As Integer
        Dim lTabLueMob As String
        Dim lTxtMobilier As New System.Text.StringBuilder
        Dim lOuvr, lClose As String
        Dim lNumLig, lPosMilieu As Integer
        Dim lOuvrExt, lDatExt, lFinExt As String
        Dim lTabLueVar As String
        Dim lTabValVar As String

        Try
            ' The local copy is deleted before the download, so an older CSV cannot be reused when
            ' the transfer fails.
            File.Delete("C:\Pelvimex\Authentic\Fichiers\mobilier.csv")
            ' recupérer le fichier distant
            SDosFileRecupFtp("mobilier.csv")

            'On fait notre tableau
            lTxtMobilier = lTxtMobilier.Append(GetFic("C:\pelvimex\Authentic\exe\TabMobilierDebut.txt"))

            Dim leftt As New RichTextBox

            lTabLueMob = GetFic("C:\Pelvimex\Authentic\Fichiers\mobilier.csv")
            ' on remet à la ligne le - mieux vaudrait reprendre les structures
            lOuvr = GetFic("C:\pelvimex\Authentic\exe\TabMobilierLigne.txt")

            lNumLig = 0
            ' The file is walked line by line on CRLF. A last line without a trailing CRLF is
            ' never read.
            lPosMilieu = lTabLueMob.IndexOf(vbCrLf)
            While lPosMilieu >= 0
                lTabLueVar = lTabLueMob.Substring(lNumLig, lPosMilieu - lNumLig)
                ' Only lines containing the quote-semicolon-quote separator are used. For
                ' "Table";"150", the separator starts at 6. The label is taken from 1 for 5
                ' characters ("Table"), and the amount from 9 for 13-6-4 = 3 characters ("150"),
                ' which drops the closing quote.
                If lTabLueVar <> "" And lTabLueVar.IndexOf(Chr(34) & ";" & Chr(34)) >= 0 Then
                    ' on ajoute la ligne
                    lClose = lTabLueVar.Substring(1, lTabLueVar.IndexOf(Chr(34) & ";" & Chr(34)) - 1)
                    lTabValVar = lTabLueVar.Substring(lTabLueVar.IndexOf(Chr(34) & ";" & Chr(34)) + 3, lTabLueVar.Length - lTabLueVar.IndexOf(Chr(34) & ";" & Chr(34)) - 4)
                    If lClose <> "TOTAL" Then
                        leftt.Text = "$$$$" & lClose & "$$$$"
                        lOuvrExt = leftt.Rtf.Replace("\u128?", "\'80")
                        lOuvrExt = lOuvrExt.Substring(lOuvrExt.IndexOf("$$$$") + 4)
                        lOuvrExt = lOuvrExt.Substring(0, lOuvrExt.IndexOf("$$$$"))
                        If lTabValVar <> "" Then
                            ' A non-empty amount is followed by a space and the \'80 escape, while
                            ' an empty amount leaves the cell empty.
                            lDatExt = lTabValVar & " \'80"
                        Else
                            lDatExt = ""
                        End If
                        lTxtMobilier = lTxtMobilier.Append(lOuvr.Replace("XXX", lOuvrExt).Replace("YYY", lDatExt))
                    Else
                        ' The end template is read only when a TOTAL line appears, so a CSV
                        ' without one yields a table with no closing part.
                        lFinExt = GetFic("C:\pelvimex\Authentic\exe\TabMobilierFin.txt")
                        lTxtMobilier = lTxtMobilier.Append(lFinExt.Replace("ZZZ", lTabValVar))
                    End If
                End If
                ' Skips the two characters of CRLF to start the next line.
                lNumLig = lPosMilieu + 2
                lPosMilieu = lTabLueMob.IndexOf(vbCrLf, lNumLig)
            End While

        Catch ex As Exception
            MsgBoxTrace("Erreur lors de la constitution du tableau de mobilier.")
            WriteTraceException(ex)
            Return "---"
        End Try
        ' gStyleFont is inserted before every \lang1036\ sequence so that the whole table takes
        ' the configured font.
        Return lTxtMobilier.ToString.Replace("\lang1036\", gStyleFont & "\lang1036\")
    End Function

    ''' <summary>
    ''' Fonction de Build du fichier de mobilier avec la V700
    ''' </summary>
    ''' <param name="rtf"></param>
    Public Sub BuildTableauMobilierV700(rtf As Authentic.Rao.IO.Text.RichText.RichTextFormat)

        ' Downloads a fresh mobilier.csv and passes it to the overload below. If no file arrives,
        ' "---" is appended to the last section instead. Any error is traced and shown to the
        ' user, and the document is left as it was.
        WriteTrace("  BuildTableauMobilierV700")
        Try

            File.Delete("C:\Pelvimex\Authentic\Fichiers\mobilier.csv")
            ' recupérer le fichier distant
            SDosFileRecupFtp("mobilier.csv")
            Dim fiMob As New FileInfo("C:\Pelvimex\Authentic\Fichiers\mobilier.csv")
            If fiMob.Exists Then
                BuildTableauMobilierV700(rtf, fiMob)
            Else
                Developpeur.swalle.Done(DateTimeEx.September(2020, 18), "mettre un texte de remplacement....juste un espace", Nothing)
                rtf.Document.Sections.LastOrDefault.AppendText("---")
            End If

        Catch ex As Exception
            MsgBoxTrace("Erreur lors de la constitution du tableau de mobilier.")
            WriteTraceException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fonction de Build du fichier de mobilier avec la V700
    ''' </summary>
    ''' <param name="rtf"></param>
    ''' <param name="fiMobilier"></param>
    Public Sub BuildTableauMobilierV700(rtf As Authentic.Rao.IO.Text.RichText.RichTextFormat, fiMobilier As FileInfo)

        ' Parses the CSV into label/amount pairs using the same quoting and CRLF rules as
        ' GetVarMobilier. The TOTAL line is kept as an ordinary pair, and
        ' ActeHelper.AppendTableauMobilierV700 renders the table.
        WriteTrace("  BuildTableauMobilierV700")
        Try

            Dim tbMob As New List(Of String())
            ' on remet à la ligne le - mieux vaudrait reprendre les structures

            Dim tbLueMob As String = fiMobilier.GetTextContent(rtf.Header.CharacterSet.Encoding)
            Dim lClose As String
            Dim strVal As String

            Dim tbLuVar As String

            Dim lNumLig As Integer = 0
            Dim lPosMilieu As Integer = tbLueMob.IndexOf(vbCrLf)

            ' An empty paragraph is appended first so the table starts on a line of its own.
            rtf.Document.Sections.LastOrDefault.AppendTextParagraph()


            While lPosMilieu >= 0

                tbLuVar = tbLueMob.Substring(lNumLig, lPosMilieu - lNumLig)
                If tbLuVar <> "" And tbLuVar.IndexOf(Chr(34) & ";" & Chr(34)) >= 0 Then
                    ' on ajoute la ligne

                    lClose = tbLuVar.Substring(1, tbLuVar.IndexOf(Chr(34) & ";" & Chr(34)) - 1).Replace(vbLf, vbCrLf)
                    ' Same offsets as in GetVarMobilier: the amount starts three characters after
                    ' the separator and loses its final quote. The label above also has bare LF
                    ' characters turned into CRLF.
                    strVal = tbLuVar.Substring(tbLuVar.IndexOf(
                                                Chr(34) & ";" & Chr(34)) + 3, tbLuVar.Length - tbLuVar.IndexOf(
                                                Chr(34) & ";" & Chr(34)) - 4)

                    Dim mobUnit As String() = New String() {lClose, strVal}

                    tbMob.Add(mobUnit)

                End If
                ' Moves past CRLF to the start of the next line.
                lNumLig = lPosMilieu + 2
                lPosMilieu = tbLueMob.IndexOf(vbCrLf, lNumLig)
            End While

            Authentic.Rao.Aglae.Actes.ActeHelper.AppendTableauMobilierV700(rtf, tbMob.ToArray)

        Catch ex As Exception
            MsgBoxTrace("Erreur lors de la constitution du tableau de mobilier.")
            WriteTraceException(ex)
        End Try
    End Sub

    Public Function GetVarEff(ByVal aValVar As String, ByVal aClasse As String, ByVal aIdVar As String, _
                ByVal aStrIdx As String, Optional ByRef aMd5 As String = "") As String

        ' Works like GetVarOri for EFF files, with two additions. A file that does not start with
        ' {\rtf1 is treated as an older plain-text model: ReplaceRtf converts it and its raw text
        ' is hashed. After every path that reaches the end, including a missing file, colour index
        ' 2 is swapped for GetStrCf6() when VarIsTele flags the class+B_900+suffix name.
        WriteTrace("  GetVarEff")
        Dim lTxtOri As String
        Dim lNomFic, lValNom As String
        Dim lTailleVarOri As Integer
        Dim lValNomEx As String
        Dim lFin As New RichTextBox

        lValNom = aValVar
        ' Example: class "X", id "12" and suffix ".2" give "EFF" + "X_12.2.rtf", that is
        ' "EFFX_12.2.rtf".
        lNomFic = "EFF" & aClasse & "_" & aIdVar & aStrIdx & ".rtf"

        If gConserverActeLocal = False Then
            SDosFileRecupFtp(lNomFic)

        Else
            WriteTrace("Conservation " & lNomFic & " Local")
            Return ""
        End If
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\" & lNomFic) = True Then
            Dim lStreamInput As New StreamReader("C:\Pelvimex\Authentic\Fichiers\" & lNomFic) 'lecture 
            lTxtOri = lStreamInput.ReadToEnd
            lStreamInput.Close()

            If lTxtOri <> "" Then
                ' Checking the RTF signature decides between the RTF cleaning pipeline and the
                ' plain-text conversion.
                If lTxtOri.StartsWith("{\rtf1") = True Then
                    lFin.Rtf = lTxtOri
                    aMd5 = CrypterEnMD5String(lFin.Text)
                    Try

                        lTxtOri = MoulRtf(lTxtOri)
                        Dim posSeqVar As Integer = FinSequenceRtf(lTxtOri, 0)
                        If posSeqVar = -1 Then
                            lValNom = ""
                            Return lValNom
                        End If
                        lTxtOri = lTxtOri.Substring(0, posSeqVar + 1)
                        lTxtOri = RemoveHyperlinkRtf(lTxtOri, 0)
                        lTxtOri = RemoveFieldRtf(lTxtOri, 0)
                        lTxtOri = RemoveHiddenRtf(lTxtOri, 0)
                        lTxtOri = RemoveAllCommentRtf(lTxtOri)
                        lTxtOri = RtfRemoveRcFin(lTxtOri)
                        lTxtOri = lTxtOri.Replace("\cf0", "\cf2")


                        lValNom = RemoveHeadRtf(lTxtOri)
                        lValNom = lValNom & "{\v\cf2\insrsid9646666\charrsid16717610  }"

                    Catch
                        lValNom = ""
                    End Try
                Else
                    ' ancien modèle texte
                    Try
                        ' The plain-text branch re-reads the file through GetFic and hashes that
                        ' raw text, since it has no RTF markup to strip.
                        lTxtOri = GetFic("C:\Pelvimex\Authentic\Fichiers\" & lNomFic)
                        aMd5 = CrypterEnMD5String(lTxtOri)
                        lValNom = ReplaceRtf(lTxtOri)
                        lValNom = lValNom & "{\v\cf2\insrsid9646666\charrsid16717610  }"
                    Catch ex As Exception
                    End Try
                End If

            End If

            Try
            Catch
            End Try
        End If

        ' The flag table is initialised before each check. For class X and suffix ".2", the name
        ' tested is "XB_900.2".
        InitTabVarTele()
        If VarIsTele(aClasse & "B_900" & aStrIdx) = 1 Then
            ' Every "cf2" substring is replaced, including the one in the hidden trailer added
            ' above.
            lValNom = lValNom.Replace("cf2", GetStrCf6())
        End If

        Return lValNom

    End Function


    '__________________________________________________________________________
    Public Function MergeEffetRelatif(ByVal rtf As Authentic.Rao.IO.Text.RichText.RichTextFormat, ByVal cls As String, ByVal idImm As String, ByVal idx As String) As Boolean

        ' Merges a cleaned EFF file into rtf's document, mirroring MergeOriginePropriete. An empty
        ' file reaches the end without a Return statement, so the function yields False, the
        ' Boolean default.
        WriteTrace("  MergeEffetRelatif")
        Dim lTxtOri As String
        Dim lVarOri As String
        Dim lNomFic As String
        Dim lFin As New RichTextBox

        ' cls "X", idImm "12" and idx "2" give "EFFX_12.2.rtf", with the dot inserted here.
        lNomFic = "EFF" & cls & "_" & idImm & "." & idx & ".rtf"
        If gConserverActeLocal = False Then
            SDosFileRecupFtp(lNomFic)
        Else
            WriteTrace("Conservation " & lNomFic & " Local")
            Return False
        End If
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\" & lNomFic) = True Then
            Dim lStreamInput As New StreamReader("C:\Pelvimex\Authentic\Fichiers\" & lNomFic) 'lecture 
            lTxtOri = lStreamInput.ReadToEnd
            lStreamInput.Close()
            If lTxtOri <> "" Then
                lFin.Rtf = lTxtOri

                Try

                    lTxtOri = MoulRtf(lTxtOri)
                    Dim posSeqVar As Integer = FinSequenceRtf(lTxtOri, 0)
                    If posSeqVar = -1 Then Return False
                    lTxtOri = lTxtOri.Substring(0, posSeqVar + 1)
                    lTxtOri = RemoveHyperlinkRtf(lTxtOri, 0)
                    lTxtOri = RemoveFieldRtf(lTxtOri, 0)
                    lTxtOri = RemoveHiddenRtf(lTxtOri, 0)
                    lTxtOri = RemoveAllCommentRtf(lTxtOri)
                    lTxtOri = RtfRemoveRcFin(lTxtOri)

                    ' When debugging is on, the cleaned RTF is dumped to c:\temp for inspection.
                    If Developpeur.swalle.IsDebugging Then
                        Dim fiDeb As New FileInfo("c:\temp\" & lNomFic)
                        fiDeb.SetContent(lTxtOri, False)
                    End If

                    Dim sr As New StringReader(lTxtOri)
                    Dim rtfSrc As New Authentic.Rao.IO.Text.RichText.RichTextFormat(sr)
                    ' The cleaned RTF is appended to the caller's document. A parse or merge error
                    ' shows a message and returns False.
                    rtf.Document.Merge(rtfSrc.Document)
                    Return True
                Catch ex As Exception

                    MsgRao.ShowOk("Des erreurs se sont produites durant l'insertion de l'effet relatif.")

                    Return False
                End Try
            Else
                Try
                Catch
                End Try
            End If
        Else
            Return False
        End If

    End Function


    '__________________________________________________________________________

    Public Sub CtrlCapital(ByVal aVBATabNomVar() As String, ByVal aVBATabLibVar() As String, ByVal aVBATabValVar() As String)

        ' Compares amount variables, whose names start with *C, between the document and the
        ' values passed in. It stops at the first mismatch and asks the user whether to update. On
        ' yes, two Word macros re-answer the variables and recalculate. Any exception is
        ' swallowed, so a failed check simply produces no prompt.
        Dim i, lNb As Integer
        Dim lValDoc, lValFic As String

        Try

            lNb = 0
            For i = 0 To aVBATabNomVar.Length - 1

                If aVBATabNomVar(i).StartsWith("*C") Then

                    ' *CV9.* entries are checked against the document's :V_9.1 instead. A
                    ' differing, non-empty value is written to *CV9.1 in the repertoire before the
                    ' prompt.
                    If aVBATabNomVar(i).StartsWith("*CV9.") Then
                        lValDoc = GetVariable(":V_9.1")
                        If lValDoc <> "" AndAlso lValDoc <> aVBATabValVar(i) Then
                            MajVarDtRep("*CV9.1", lValDoc)
                            lNb = 1
                            Exit For
                        End If
                    Else
                        lValDoc = GetVariable(aVBATabNomVar(i))
                        ' An empty document value is skipped, so variables that are absent from
                        ' the document never trigger the prompt.
                        If lValDoc <> "" Then
                            Try
                                ' Both sides go through the same Word number-formatting macro, so
                                ' values that differ only in layout compare equal. If the macro
                                ' fails, the raw value is kept.
                                lValDoc = ModMain.gMonWord.Run("DeformateEtReformateChiffre", lValDoc)
                            Catch ex As Exception
                            End Try
                            lValFic = aVBATabValVar(i)
                            ' "" and "---" file values are not reformatted and are compared as
                            ' they stand.
                            If lValFic <> "" AndAlso lValFic <> "---" Then
                                Try
                                    lValFic = gMonWord.Run("DeformateEtReformateChiffre", lValFic)
                                Catch ex As Exception
                                End Try
                            End If


                            If lValDoc <> lValFic Then
                                lNb = 1
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
            If lNb = 1 Then
                If MsgRao.ShowOuiNon("Un montant a été modifié en dehors de l'acte." & vbCrLf & "Désirez-vous le mettre à jour?") Then
                    Call gMonWord.Run("RéponseAuxVariablesAutomatique", 1)
                    Call gMonWord.Run("RecalculWithHide", 1)
                End If
            End If

        Catch
        End Try

    End Sub

    '__________________________________________________________________________
    Public Sub RepairMonteFic(ByVal aNoShowDial As Integer)
        ' Ajout 3.3.1.0
        Dim lTabNomVar(), lTabLibVar(), lTabValVar(), lTabIdxVar(), lTabLibDoc(), lTabIdxDoc() As String
        Dim i, j, lRetour As Integer

        ' Reads the active document's variables and adds each colon-prefixed name missing from the
        ' global dependency table gVBATabDepNomVar. It then refreshes the whole table through
        ' VBGetTabVarFromC and marks every entry state 2. When the MajVarOuverture.txt option file
        ' exists, the read goes through GetVarFromDoc and the amounts are checked with CtrlCapital
        ' first.
        WriteTrace("  RepairMonteFic")
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\MajVarOuverture.txt") Then
            Dim leDoc As String = ""
            ' In this branch only the name and value arrays are used for the amount check; the
            ' other variable arrays stay Nothing.
            GetVarFromDoc(leDoc, ModMain.gMonWord.ActiveDocument.Name, lRetour, lTabNomVar, lTabValVar, lTabLibDoc, lTabIdxDoc, 0, 0, 1)

            CtrlCapital(lTabNomVar, lTabLibDoc, lTabValVar)
        Else
            VarFromDoc(ModMain.gMonWord.ActiveDocument.Name, lTabNomVar, lTabLibVar, lTabValVar, lTabIdxVar)
        End If

        If (lTabNomVar Is Nothing) = False Then
            j = UBound(lTabNomVar)
            For i = 0 To j
                ' maj du tableau de dépendances
                If lTabNomVar(i)(0) = ":" Then
                    ' A missing table and a missing name both give -1, which means the name has to
                    ' be added.
                    Dim id As Integer = If(gVBATabDepNomVar Is Nothing, -1, Array.IndexOf(Of String)(gVBATabDepNomVar, lTabNomVar(i)))

                    If id = -1 Then
                        If gVBATabDepNomVar Is Nothing Then
                            id = 0
                            ReDim Preserve gVBATabDepNomVar(id)
                            ReDim Preserve gVBATabDepValVar(id)
                            ReDim Preserve gVBATabDepEtatVar(id)
                            ReDim Preserve gVBATabDepIdVar(id)
                        Else
                            ' A table holding a single "" is treated as empty and its slot is
                            ' reused. For example, {""} plus ":V_1.1" becomes {":V_1.1"}, not {"",
                            ' ":V_1.1"}.
                            If (gVBATabDepNomVar.Length = 1) Then
                                If gVBATabDepNomVar(0) = "" Then
                                    id = 0
                                End If
                            End If
                            If id = -1 Then
                                ' All four parallel arrays grow by one at the same index so their
                                ' rows stay aligned.
                                id = gVBATabDepNomVar.Length
                                ReDim Preserve gVBATabDepNomVar(id)
                                ReDim Preserve gVBATabDepEtatVar(id)
                                ReDim Preserve gVBATabDepValVar(id)
                                ReDim Preserve gVBATabDepIdVar(id)
                            End If
                        End If

                        gVBATabDepNomVar(id) = lTabNomVar(i)
                    End If
                End If
            Next

            Try
                ' The table is refreshed in place. A failure is ignored and leaves the states as
                ' they were.
                VBGetTabVarFromC(gVBATabDepNomVar, gVBATabDepEtatVar, gVBATabDepValVar, gVBATabDepIdVar, 1, 1)

                For i = 0 To UBound(gVBATabDepEtatVar)
                    gVBATabDepEtatVar(i) = 2
                Next

            Catch ex As Exception

            End Try

        End If

        ' A caller passing 0 gets Word's document statistics dialog at the end.
        If aNoShowDial = 0 Then
            gMonWord.Dialogs(Word.WdWordDialog.wdDialogDocumentStatistics).Show()
        End If
    End Sub

    '__________________________________________________________________________
    Public Sub GenererFichierInfosActe(ByVal pNomFichierInfos As String, ByVal pDocName As String)
        ' Writes an eight-line info file: a timestamp, the MD5 of the local SAV_ copy, the user's
        ' domain, machine and user names, the preselection number and date, and the AglaeActive
        ' flag. The file is then uploaded by its bare file name. Errors are only traced.
        Try
            Dim lDtTermo As String = Date.Now.ToString("dd/MM/yyyy HH:mm:ss")
            ' Hashes the SAV_ copy, so SaveDoc must call this after CopyFic and before deleting
            ' that copy.
            Dim lMd5Fic As String = CrypterEnMD5("C:\Pelvimex\Authentic\Fichiers\SAV_" & pDocName)

            ' FileMode.Create replaces any existing info file with the same name.
            Dim lStream As System.IO.Stream = System.IO.File.Open(pNomFichierInfos, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
            Dim lStreamWriter As System.IO.StreamWriter = New System.IO.StreamWriter(lStream)
            lStreamWriter.WriteLine(lDtTermo)
            lStreamWriter.WriteLine(lMd5Fic)
            lStreamWriter.WriteLine(Environment.UserDomainName)
            lStreamWriter.WriteLine(Environment.MachineName)
            lStreamWriter.WriteLine(Environment.UserName)
            lStreamWriter.WriteLine("Preselection=" & gStrNumPre)
            lStreamWriter.WriteLine("PreselectDt=" & gStrDtPre)

            If BooleanEx.IsTrue(gRaoAglaeProvider?.Activated) Then lStreamWriter.WriteLine("AglaeActive=true") Else lStreamWriter.WriteLine("AglaeActive=false")
            lStreamWriter.Close()

            ' Pending window messages are processed before the upload.
            Application.DoEvents()

            SDosFileSendFtp(Path.GetFileName(pNomFichierInfos))

        Catch ex As Exception
            WriteTrace("  PB génération fichier d'infos : " & ex.Message)
        End Try
    End Sub

    '__________________________________________________________________________
    Public Sub GenererFichierInfosDtrep(ByVal pNomFichierInfos As String)
        ' Writes a single timestamp line to the given file and uploads it under its bare name.
        ' Failures are only traced.
        Try
            Dim lDtTermo As String = Date.Now.ToString("dd/MM/yyyy HH:mm:ss")

            Dim lStream As System.IO.Stream = System.IO.File.Open(pNomFichierInfos, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
            Dim lStreamWriter As System.IO.StreamWriter = New System.IO.StreamWriter(lStream)
            lStreamWriter.WriteLine(lDtTermo)
            lStreamWriter.Close()

            Application.DoEvents()
            ModGlo.SDosFileSendFtp(Path.GetFileName(pNomFichierInfos))

        Catch ex As Exception
            ModTrace.WriteTrace("  PB génération fichier d'infos dtrep : " & ex.Message)
        End Try
    End Sub

    '__________________________________________________________________________
    Public Function SaveDoc() As Integer

        ' Saves the active act and sends it, with its data tables, to the server. Return values: 0
        ' when the save succeeds, 0 when the user declines the image warning, and 1 when the
        ' document post-processing fails and gIsAuthenticDoc is switched off. An unexpected error
        ' also returns 0 through Exit Function, but in that case SavDone.txt is not created.
        WriteTrace("  SaveDoc")
        Dim lDocRAODone As Integer
        Dim lRetSav As Integer
        Dim aFicSaveSortie As System.IO.Stream

        ' Declining the image warning still drops the SavOk.txt marker and returns 0 without
        ' saving.
        If ControlerImages(ModMain.gActe0Doc) Then
            If (Not MsgRao.ShowOuiNon("Une image est présente dans l'acte." & vbCrLf & "Cela peut poser des problèmes de compatibilité avec Authentic et n'est pas valide pour téléacte." & vbCrLf & vbCrLf & "Souhaitez-vous malgré tout continuer ?")) Then
                aFicSaveSortie = System.IO.File.Create("C:\Pelvimex\Authentic\exe\Evt\SavOk.txt")
                aFicSaveSortie.Close()
                Return 0
            End If
        End If

        ' Both last-save timestamps are reset before the save starts, even if it fails later.
        gHeureDerniereSauvegarde = DateTime.Now
        gHeureDerniereSauvegardeAuto = DateTime.Now
        lRetSav = 0

        gRaoTermo.ShowMe("Sauvegarde de l'acte...")

        Try

            ' The SavOk.txt marker is created at the start of the save and SavDone.txt only at the
            ' very end.
            aFicSaveSortie = System.IO.File.Create("C:\Pelvimex\Authentic\exe\Evt\SavOk.txt")
            aFicSaveSortie.Close()
            System.Windows.Forms.Application.DoEvents()

            ' Ten increments of 10 across the save bring the progress bar to 100.
            gRaoTermo.ProgressBar1.Increment(10)

            ' gDocName is forced to end in .doc so the SAV_ copy and the info file names are
            ' derived from it consistently.
            If gDocName.EndsWith(".doc") = False Then
                gDocName = gDocName & ".doc"
            End If

            ' A failed save gets a single retry after DoEvents and a 100 ms pause. A second
            ' failure falls to the outer Catch.
            Try
                ContentSaveSecure(gMonWord.ActiveDocument)
            Catch ex As Exception
                Application.DoEvents()
                Thread.Sleep(100)
                ContentSaveSecure(gMonWord.ActiveDocument)
            End Try


            enregistrerNbPage()

            CopyFic("C:\Pelvimex\Authentic\Fichiers\" & gDocName, "C:\Pelvimex\Authentic\Fichiers\SAV_" & gDocName)
            gRaoTermo.ProgressBar1.Increment(10)
            ' The SAV_ copy is uploaded under the act's original name, gDocNameOri.
            SDosFileSendRenameFtp("SAV_" & gDocName, gDocNameOri)

            gRaoTermo.ProgressBar1.Increment(10)
            Dim lNomFichierInfos As String = "C:\Pelvimex\Authentic\Fichiers\" & Path.GetFileNameWithoutExtension(gDocName) & "_infos.txt"
            ' The info file is built while the SAV_ copy still exists, because it hashes that
            ' copy.
            GenererFichierInfosActe(lNomFichierInfos, gDocName)

            ' Local temporary files are removed after the upload. A failed delete is only traced
            ' and does not stop the save.
            Try
                If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\SAV_" & gDocName) Then
                    KillFileSecure("C:\Pelvimex\Authentic\Fichiers\SAV_" & gDocName)
                End If
            Catch exIg As Exception
                WriteTrace("Echec Supression : SAV_" & gDocName & " " & exIg.Message)
            End Try

            Try
                If System.IO.File.Exists(lNomFichierInfos) Then
                    KillFileSecure(lNomFichierInfos)
                End If
            Catch exIn As Exception
                WriteTrace("Echec Supression : " & lNomFichierInfos & " " & exIn.Message)
            End Try

            ' The DocumentAuthentic macro runs with 0, and the document is then saved again.
            If (gIsAuthenticDoc = 1) Then
                gMonWord.Run("DocumentAuthentic", 0)
            End If
            Try
                ContentSaveSecure(gMonWord.ActiveDocument)
            Catch ex As Exception
                Application.DoEvents()
                Thread.Sleep(100)
                ContentSaveSecure(gMonWord.ActiveDocument)
            End Try

            Try
                WriteTrace("  VBCExportDtChoix")
                VBCExportDtChoix(gpxGlo, gpxRao)
                WriteTrace("  VBCExportDtIndexa")
                VBCExportDtIndexa(gpxGlo, gpxRao)
                WriteTrace("  ExportInsertClause")
                ExportInsertClause()
                ExportFlagRao()
                ' The variable table is exported only when a variable update, a repair or
                ' DoRepairDtVar asks for it. Any export failure is traced and the uploads still
                ' run.
                If gMajDtVar = 1 Or gRepairMonteFic = 1 Or DoRepairDtVar() Then
                    VBCExportDtVar(gpxGlo)
                End If
            Catch ex As Exception
                WriteTrace("Echec  VBCExport")
            End Try

            gRaoTermo.ProgressBar1.Increment(10)
            DtChoixSendFtp()
            DtFlagSendFtp()
            gRaoTermo.ProgressBar1.Increment(10)
            DtIndexaSendFtp()
            gRaoTermo.ProgressBar1.Increment(10)
            DtVarSendFtp()

            gRaoTermo.ProgressBar1.Increment(10)
            ClaSendFtp()
            gRaoTermo.ProgressBar1.Increment(10)

            MenuSendFtp()

            gRaoTermo.ProgressBar1.Increment(10)
            DtRepSendFtp()
            ' After DtRep is uploaded, the remote DtRep.txt replaces DtRep.ori.
            SDosFileDeleteFtp("DtRep.ori")
            SDosFileRenameFtp("DtRep.txt", "DtRep.ori")
            If gIsAuthenticDoc = 1 Then
                Try
                    WriteTrace("  FiltreGenapi")
                    gMonWord.Run("FiltreGenapi")
                    WriteTrace("  ExportFicIntOriEffRep")
                    ExportFicIntOriEffRep(gActe0Doc)
                    gMonWord.Run("DocumentAuthentic", 0)
                    WriteTrace("  gActe0Doc.Save()")

                    ContentSaveSecure(gActe0Doc)
                    'corrige bug indice qui ne s'actualisait pas sous 2007 car le document n'était pas sauvegardé en temporaire
                    Try
                        GenererDtRepActe(gDocName)
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                    ' A failure here turns the document flag off, so later events treat the act as
                    ' a plain document. The progress window is hidden while the message shows.
                    lRetSav = 1
                    gRaoTermo.Hide()

                    MsgBoxTrace("Un problème est survenu lors du traitement du document Authentic. " & vbCr _
                    & "Certaines fonctionnalités vont être désactivées pour tenter de prendre " & vbCr _
                    & "en charge votre document. ", vbOKOnly, "Rédaction interactive")

                    WriteTrace(ex.Message)
                    WriteTraceException(ex)
                    gIsAuthenticDoc = 0
                    gRaoTermo.Show()
                End Try

            End If
            gRaoTermo.ProgressBar1.Increment(10)

            ' When CtrlDtRep reports 1, DtRep is uploaded again and the remote .ori is removed.
            ' Otherwise the new repertoire variables are written first and the check is run once
            ' more.
            If (CtrlDtRep() = 1) Then
                'Comme anormalité sur le traitement du calcul d'indice, 
                'on tente à nouveau une récupération de en local du fihcier et une mise à jour de l'indice
                DtRepSendFtp() 'tricherie car la sauvegarde de DtRep n'est pas possible ici
                SDosFileDeleteFtp("DtRep.ori")
            Else
                Dim lStentc As String = ""
                Dim lStenc As String = ""
                WriteVarToRep(lStentc, lStenc, gNewNbVarRep, gNewTabNomVarRep, gNewTabValVarRep)
                If CtrlDtRep() = 1 Then
                    'Comme anormalité sur le traitement du calcul d'indice, 
                    'on tente à nouveau une récupération de en local du fichier et une mise à jour de l'indice
                    DtRepSendFtp() 'tricherie car la sauvegarde de DtRep n'est pas possible ici

                End If
            End If
        Catch ex As Exception
            gRaoTermo.HideMe()
            MsgBoxTrace(ex.ToString(), vbOKOnly, "Rédaction interactive")
            Exit Function
        End Try

        gRaoTermo.HideMe()
        ' SavDone.txt marks a save that reached the end, whichever value is returned.
        aFicSaveSortie = System.IO.File.Create("C:\Pelvimex\Authentic\exe\Evt\SavDone.txt")
        aFicSaveSortie.Close()
        Return lRetSav
    End Function

    '__________________________________________________________________________
    Public Sub PasteAuthentic()
        ' Pastes clipboard content into the active document after cleaning it. Plain text goes
        ' straight to RaoPaste. RTF is cleaned first: line breaks, links, fields (their text is
        ' kept), hidden text, comments, images, revisions and colour indices 2 and 6 are removed.
        ' The cleaned RTF is normalised through a RichTextBox, put back on the clipboard and then
        ' pasted.
        WriteTrace("  New PasteAuthentic")
        Dim lClipRtf As String
        Dim lIsText As Boolean = False
        Dim lMonData As New DataObject
        Try
            lMonData = ClipboardGetDataObjectSecure()
            lClipRtf = lMonData.GetData(DataFormats.Rtf, True)

            ' If there is no RTF on the clipboard, plain text is tried and the paste is flagged as
            ' text.
            If lClipRtf Is Nothing Then
                lClipRtf = lMonData.GetData(DataFormats.Text, True)
                lIsText = True
            End If
        Catch
        End Try

        ' Neither format available, or a failed clipboard read, leaves lClipRtf as Nothing and
        ' gives this message.
        If lClipRtf Is Nothing Then
            MsgBoxTrace("Format de Presse papier non pris en charge dans un document Authen.Tic", _
                              vbOKOnly, "Authen.Tic")

        Else
            Dim r As Integer

            If lIsText = True Then
                RaoPaste(gMonWord.ActiveDocument.Name, 1, 0)
            Else
                If lClipRtf IsNot Nothing AndAlso lClipRtf <> "" Then
                    Try
                        ' CRLF in RTF source carries no content, so removing it changes nothing in
                        ' the rendered text.
                        lClipRtf = lClipRtf.Replace(vbCrLf, "")
                        lClipRtf = lClipRtf.Replace("\\saftnnar", "")
                        lClipRtf = lClipRtf.Replace("\saftnnar", "")
                        lClipRtf = lClipRtf.Replace(" \u8194\'20", "")
                        lClipRtf = lClipRtf.Replace(" \u8195\'20", "")
                        lClipRtf = RemoveAllHyperlinkRtfAvecSectd(lClipRtf)
                        lClipRtf = RemoveFieldRtfLeaveText(lClipRtf, 0)
                        lClipRtf = RemoveAllHiddenRtf(lClipRtf)
                        lClipRtf = RemoveAllCommentRtf(lClipRtf)
                        lClipRtf = RemoveImagesRtf(lClipRtf, 0)
                        lClipRtf = RemoveRevisionsRtf(lClipRtf, 0)
                        lClipRtf = lClipRtf.Replace("\cf2", "")
                        lClipRtf = lClipRtf.Replace("\cf6", "")
                        lClipRtf = lClipRtf.Replace(GetStrCf6(), "")
                        'Quick fix pour le bouton VEILLEMOBILIERE problème avec le presse papier
                        lClipRtf = lClipRtf.Replace("\sectd \ltrsect\linex0\endnhere\sectdefaultcl\sftnbj ", "")

                    Catch ex As Exception
                        MsgBoxTrace("Erreur de format dans le contenu du presse papier.", _
                                       vbOKOnly, "Authen.Tic")
                        WriteTraceException(ex)
                        Exit Sub
                    End Try

                    Try
                        Dim lRtfTxtBox As RichTextBox = New RichTextBox()
                        lRtfTxtBox.Rtf = lClipRtf

                        ' The RichTextBox round trip rewrites the cleaned RTF in the control's own
                        ' form before the paragraph edits.
                        lClipRtf = lRtfTxtBox.Rtf

                        ' \pard is hidden behind a placeholder so that adding a space after \par
                        ' does not split it. For example, "\pard\par" becomes "¤¤¤¤¤\par", then
                        ' "¤¤¤¤¤\par ", then "\pard\par ".
                        lClipRtf = lClipRtf.Replace("\pard", "¤¤¤¤¤")
                        lClipRtf = lClipRtf.Replace("\par", "\par ")
                        lClipRtf = lClipRtf.Replace("¤¤¤¤¤", "\pard")

                        ' The last "\par " (5 characters) is removed so the pasted block does not
                        ' add an empty paragraph. If no \par exists, Remove throws and the catch
                        ' shows the format error.
                        lClipRtf = lClipRtf.Remove(lClipRtf.LastIndexOf("\par "), 5)
                        lRtfTxtBox.Dispose()
                    Catch ex As Exception
                        MsgBoxTrace("Erreur de format dans le contenu du presse papier.", _
                                       vbOKOnly, "Authen.Tic")
                        WriteTraceException(ex)
                        Exit Sub
                    End Try

                    If lClipRtf <> "" Then
                        Try
                            gDataObjOut.SetData(DataFormats.Rtf, True, lClipRtf)
                            r = 0
                            Try
                                ClipboardSetDataObjectSecure(gDataObjOut, True)
                                System.Windows.Forms.Application.DoEvents()
                                r = 1
                            Catch ex1 As Exception
                                WriteTrace("Echec ClipboardSetDataObjectSecure(gDataObjOut, True) :" & ex1.Message)
                            End Try

                            ' r stays 0 only when writing to the clipboard threw.
                            If r = 0 Then
                                MsgBox("Collage impossible")
                            Else
                                RaoPaste(gMonWord.ActiveDocument.Name, 1, 0)
                            End If

                        Catch ex As Exception
                            MsgBoxTrace(ex.ToString())
                        End Try
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub PasteAuthenticOri()
        ' Pastes after a lighter cleaning than PasteAuthentic: links, fields, hidden text,
        ' comments and colours 2 and 6 are removed. Content that does not start with {\rtf1 is
        ' pasted directly. Cleaned RTF is pasted only if it still has visible text. The original
        ' clipboard RTF is restored afterwards.
        WriteTrace("  PasteAuthentic")
        Dim lClipRtf As String
        Dim lClipTxt As String
        Dim lClipTexte As String
        lClipRtf = GetClipRtf()


        If lClipRtf IsNot Nothing AndAlso lClipRtf <> "" Then
            If lClipRtf.StartsWith("{\rtf1") = False Then
                RaoPaste(gMonWord.ActiveDocument.Name, 1, 0)
            Else
                lClipTxt = lClipRtf
                'exemple de \cf6 variable dont le format de caractère 
                'est rafraichi dynamiquement par Authentic Texte
                'On le supprime donc pour eviter les doublons.
                lClipTxt = RemoveHyperlinkRtf(lClipTxt, 0)
                lClipTxt = RemoveFieldRtf(lClipTxt, 0)
                lClipTxt = RemoveHiddenRtf(lClipTxt, 0)
                lClipTxt = RemoveCommentRtf(lClipTxt, 0)
                lClipTxt = lClipTxt.Replace("\cf2", "")
                lClipTxt = lClipTxt.Replace("\cf6", "")
                lClipTxt = lClipTxt.Replace(GetStrCf6(), "")

                ' The RichTextBox only measures the visible text, so that an all-markup clip is
                ' not pasted.
                Dim lRtfTxtBox As RichTextBox = New RichTextBox()
                lRtfTxtBox.Rtf = lClipTxt
                lClipTexte = lRtfTxtBox.Text
                lRtfTxtBox.Dispose()

                If lClipTexte <> "" Then
                    Dim r As Integer
                    Try
                        gDataObjOut.SetData(DataFormats.Rtf, True, lClipTxt)

                        r = 0
                        Try
                            ClipboardSetDataObjectSecure(gDataObjOut, True)
                            System.Windows.Forms.Application.DoEvents()
                            r = 1
                        Catch ex As Exception
                            WriteTrace("Echec ClipboardSetDataObjectSecure(gDataObjOut, True) :" & ex.Message)
                        End Try

                        If r = 0 Then
                            MsgBox("Collage impossible")
                        Else
                            RaoPaste(gMonWord.ActiveDocument.Name, 1, 0)
                        End If
                    Catch ex As Exception
                        MsgBoxTrace(ex.ToString())
                    End Try

                    ' The user's original clipboard RTF is put back after the cleaned version has
                    ' been pasted.
                    SetClipRtf(lClipRtf)

                End If
            End If
        End If

    End Sub

    Public Sub MsgSaveAs()
        WriteTrace("  MsgSaveAs")

        ' The dialog has neither a Cancel nor a No button, so it acts as a plain notice.
        Dim lFen As New MsgRao
        lFen.TextMsg = "Cette fonctionnalité est interdite dans les documents Authentic. " & vbCrLf & _
                "Utilisez de préférence la commande ""Copier sous..."" prévue à cet effet" & vbCrLf & _
                " et présente sous le menu ""Maintenance"" dans le bandeau Word."
        lFen.AsBtAnnul = 0
        lFen.AsBtNon = 0
        lFen.ShowDialog()
        lFen.Dispose()
    End Sub

    '__________________________________________________________________________
    Public Sub GereEvt(ByRef FileStr As String, ByRef NameStr As String, ByRef EvtArgs As String())
        If gWordEvt = 1 Then
            If System.IO.File.Exists("C:\Pelvimex\Authentic\exe\Evt\WordToRao.txt") Then

                ' lecture du fichier WordToRao (transfert Word -> DotRAO)
                Dim lStream As StreamReader = Nothing
                Try
                    lStream = New StreamReader("C:\Pelvimex\Authentic\exe\Evt\WordToRao.txt")

                    FileStr = lStream.ReadLine
                    NameStr = lStream.ReadLine
                    EvtArgs = Nothing
                    Do While lStream.EndOfStream = False
                        Dim lArg As String = lStream.ReadLine
                        If Not String.IsNullOrEmpty(lArg) Then
                            ' The array grows by one for each non-empty line. For example, lines
                            ' "a", "" and "b" after the first two give {"a","b"}. EvtArgs stays
                            ' Nothing when there are none.
                            ReDim Preserve EvtArgs(If(EvtArgs Is Nothing, 0, EvtArgs.Length))
                            EvtArgs(EvtArgs.Length - 1) = lArg
                        End If
                    Loop
                    ' évite le flag de lock en fin de traitement
                Catch ex As Exception
                    WriteTrace(" Echec d'accès au fichier WordToRao")
                    WriteTraceException(ex)
                    ' After a read failure both strings are emptied, so no command below can
                    ' match.
                    FileStr = ""
                    NameStr = ""
                Finally
                    If lStream IsNot Nothing Then lStream.Close()
                End Try
                ModTrace.WriteTrace(String.Format("**** Nouvel Evenement RAO {0} {1} ****", FileStr, NameStr))

                Dim lNameDoc As String
                ' If the act's name cannot be read, only SAVEAS continues.
                Try
                    lNameDoc = GetDocNameSecure(gActe0Doc)
                Catch
                    If FileStr <> "SAVEAS" Then
                        Exit Sub
                    End If
                End Try

                ' EDITIONJURIDIQUE and REGENCLA clear gWordEvt here, which makes the check below
                ' skip every other branch.
                If FileStr = "EDITIONJURIDIQUE" And NameStr = lNameDoc Then
                    EditionJuridique(NameStr)
                    gWordEvt = 0
                End If

                If FileStr = "REGENCLA" Then
                    WriteTrace("Régénération Cla / Cla_menu")
                    RemplirTableauDeClauses()
                    ModVB.ExportInsertClause()
                    ClaSendFtp()
                    MenuSendFtp()
                    gWordEvt = 0
                End If

                If gActeIsReadOnly = 0 And gWordEvt = 1 Then
                    ' The document flag is recomputed by a Word macro for each event that gets
                    ' this far.
                    gIsAuthenticDoc = gMonWord.Run("InitDocumentAuthentic")

                    If FileStr = "SAVEAS" And NameStr = gDocName Then
                        MsgSaveAs()
                        gWordEvt = 0
                    Else
                        ' The warning about disabled features is shown when the flag is off for
                        ' one of the listed start commands. Dispatch then continues below.
                        If gIsAuthenticDoc = 0 And NameStr = lNameDoc And _
                           (FileStr = "EDITVAR" Or FileStr = "DEMARRAGEREPAIRMONTEFIC" _
                            Or FileStr = "DEMARRAGEMAJVAR" Or FileStr = "DEMARRAGEBIBLE" _
                            Or FileStr = "SUITEDP" Or FileStr = "SUITEDV" _
                            Or FileStr = "SUITEDIV" Or FileStr = "DEMARRAGERAO" _
                            Or FileStr = "FORCEDEMARRAGERAO") Then
                            Dim lFen As New MsgRao
                            lFen.TextMsg = "Certaines fonctionnalités ont été désactivées en raison d'anomalies détectées dans votre document. " & vbCr & _
                            "Vous pouvez décider de les réactiver (menu ""Authentic"" ligne ""Document Authentic""), " & vbCr & _
                            "mais au risque d'un fonctionnement anormal."
                            lFen.AsBtAnnul = 0
                            lFen.AsBtNon = 0
                            lFen.ShowDialog()
                            lFen.Dispose()
                        End If

                        If FileStr = "RAZRAO" And NameStr = lNameDoc Then
                            gWordEvt = 0
                            If gIsAuthenticDoc = 1 Then
                                Dim lFen As New MsgRao

                                lFen.TextMsg = "Attention, cette commande va effacer l'intégralité" & vbCrLf _
                                & "de votre rédaction interactive ainsi que le contenu du document. " & vbCrLf _
                                & "Voulez-vous poursuivre cette action ?"
                                lFen.AsBtAnnul = 0
                                lFen.ShowDialog()
                                lFen.Dispose()

                                ' The dialog's answer is read from gRetBeforeClose, and only a Yes
                                ' erases the interactive drafting.
                                If gRetBeforeClose = MsgBoxResult.Yes Then
                                    VBRazRao()
                                End If
                            End If

                        ElseIf FileStr?.StartsWith("ALLERAUMENU") And NameStr = lNameDoc Then
                            ' The command carries its arguments as "ALLERAUMENU-menu-index". For
                            ' example, "ALLERAUMENU-M1-3" opens menu "M1" at index 3, with the
                            ' index converted to Integer.
                            Dim lNomMenu As String = StringEx.Split(FileStr, "-", StringSplitOptions.None)(1)
                            Dim lIndex As Integer = StringEx.Split(FileStr, "-", StringSplitOptions.None)(2)
                            AllerAuMenu(lNomMenu, lIndex)
                            gWordEvt = 0

                        ElseIf FileStr = "NEWRAO" And NameStr = lNameDoc Then
                            ClassWin32Api.ShowWindow(gwNewRao.Handle, 1)
                            gwNewRao.btnVueRao1_Click(gwNewRao, New EventArgs)
                            ' Growing the window by one pixel and shrinking it back leaves its
                            ' size unchanged but triggers its resize handling.
                            gwNewRao.Size = New Size(gwNewRao.Size.Width + 1, gwNewRao.Size.Height)
                            gwNewRao.Size = New Size(gwNewRao.Size.Width - 1, gwNewRao.Size.Height)
                            gWordEvt = 0

                        ElseIf FileStr = "EDITERCLAUSE" And NameStr = lNameDoc Then

                            gWordEvt = 0
                            '!!!!!!!!!!!!!TRAITEMENT ACCEPTE POUR BIBLEFROMWORD
                            Select Case Authentic.Outils.ConfigurationManager.Configuration.Environment
                                ' The clause editor opens only when the configured environment
                                ' value is below 40.
                                Case Is < 40
                                    If Not EnumerableEx.IsNullOrEmpty(EvtArgs) Then
                                        ' EvtArgs(0) is split on "\", and parts 2 and 3 are joined
                                        ' with ':' into the clause id. For example, "a\b\R\C"
                                        ' gives "R:C". Fewer than four parts do nothing.
                                        Dim aEditerClause = StringEx.Split(EvtArgs(0), "\", StringSplitOptions.None)
                                        If aEditerClause.Length >= 4 Then
                                            Dim lClaId = String.Concat(aEditerClause(2), ":", aEditerClause(3))
                                            Dim lCla As Clause = gBible.GetOrAddClauseQualifiee(lClaId)

                                            If _frmEditerClause Is Nothing Then
                                                _frmEditerClause = New SingleControlDialog(Of BibleConsolideeFrtControl)(DockStyle.Fill)
                                                _frmEditerClause.Control.BibleConsolidee =
                                                    New RepertoireBibleFrtConsolidee(
                                                        New System.IO.DirectoryInfo(My.Settings.RepertoireBible),
                                                        gBible, Nothing, False, False)
                                                ' Closing the window saves the chosen bible folder
                                                ' to the settings and clears the field, so the next
                                                ' event builds a new window.
                                                AddHandler _frmEditerClause.FormClosing,
                                                    Sub(o, evt)
                                                        My.Settings.RepertoireBible = _frmEditerClause.Control.BibleConsolideeDirectory.FullName
                                                        My.Settings.Save()
                                                        _frmEditerClause = Nothing
                                                    End Sub
                                            End If
                                            ' The clause is selected once the search completes,
                                            ' whether or not the search was cancelled.
                                            _frmEditerClause.Control.BeginSearch(lCla.Repertoire.Cle, New Regex(lCla.Repertoire.Nom), New Regex(lCla.Nom)).OnCompleted(
                                                    Sub(canceled) _frmEditerClause.Control.SelectedClause = lCla
                                                )
                                            _frmEditerClause.Show()
                                        End If
                                    End If
                            End Select
                        ElseIf FileStr = "DATESIGNATURE" And NameStr = lNameDoc Then
                            WriteTrace("  DATESIGNATURE")
                            Dim lFen As New FenDateSign
                            lFen.ShowDialog()
                            gWordEvt = 0
                        ElseIf FileStr = "COLLAGEAUTHENTIC" And NameStr = lNameDoc Then
                            PasteAuthentic()
                            gWordEvt = 0
                        ElseIf FileStr = "ENREGISTREMENT" And NameStr = lNameDoc Then
                            ' A non-zero save result leaves gWordEvt at 1 and raises event code
                            ' 10000 instead.
                            If SaveDoc() = 0 Then
                                gWordEvt = 0
                            Else
                                gpxRao.VBCEvent.iSetEvtCode(10000)
                            End If
                        ElseIf FileStr = "EDITVAR" And NameStr = lNameDoc Then
                            ' Opens the variables tab, or moves to the next variable if it is
                            ' already open. A minimised window is restored first, and the focus
                            ' ends in the variable text box.
                            If gIsAuthenticDoc = 1 Then
                                If gwNewRao.OngletVar1.Visible = False Then
                                    gwNewRao.btnOngletVariables.Selectionner(True)
                                Else
                                    gwNewRao.OngletVar1.SelectionnerSuivante()

                                End If
                                If gwNewRao.WindowState = FormWindowState.Minimized Then
                                    ClassWin32Api.ShowWindow(gwNewRao.Handle, 1)

                                    gwNewRao.btnVueRao1_Click(gwNewRao, New EventArgs)
                                    gwNewRao.Invalidate()
                                    gwNewRao.Size = New Size(gwNewRao.Size.Width + 1, gwNewRao.Size.Height)
                                    gwNewRao.Size = New Size(gwNewRao.Size.Width - 1, gwNewRao.Size.Height)
                                End If
                                gwNewRao.Activate()
                                gwNewRao.OngletVar1.tbTexteVariable.Focus()
                            End If

                            gWordEvt = 0
                        ElseIf FileStr = "DEMARRAGEREPAIRMONTEFIC" And NameStr = lNameDoc Then

                            If gIsAuthenticDoc = 1 Then
                                ' The repair flag is set before RepairMonteFic so that SaveDoc
                                ' later exports the variable table.
                                gMajDocToDo = 0
                                gRepairMonteFic = 1
                                RepairMonteFic(0)
                            End If
                            gWordEvt = 0

                        ElseIf FileStr = "DEMARRAGEMAJVAR" And NameStr = lNameDoc Then
                            If gIsAuthenticDoc = 1 Then
                                MajVarDeuxPoint()
                                Try
                                    gMonWord.Run("RAVActualisationDesVariables")
                                Catch
                                End Try
                            End If
                            gWordEvt = 0

                        ElseIf FileStr = "DEMARRAGEBIBLE" And NameStr = lNameDoc Then
                            If gIsAuthenticDoc = 1 Then
                                MacroBible()
                            End If
                            gWordEvt = 0
                        ElseIf FileStr = "SUPPRIMERVAR" And NameStr = lNameDoc Then
                            Dim lFenSupp As New SupprVar
                            lFenSupp.ShowDialog()
                            gWordEvt = 0
                        ElseIf FileStr = "DEMARRAGEDIV" And NameStr = lNameDoc Then
                            Dim lDtRepStr As String
                            ' DEMARRAGEDIV, DEMARRAGEDP and DEMARRAGEDV all hash the local file
                            ' with index 24 and set EtatDP to "DEMARRAGEDP".
                            VBGetNameLocal(lDtRepStr, gpxGlo, 24)
                            gMd5DtRep = CrypterEnMD5(lDtRepStr)

                            gWordEvt = 0
                            EtatDP = "DEMARRAGEDP"
                        ElseIf FileStr = "DEMARRAGEDP" And NameStr = lNameDoc Then
                            Dim lDtRepStr As String
                            VBGetNameLocal(lDtRepStr, gpxGlo, 24)
                            gMd5DtRep = CrypterEnMD5(lDtRepStr)

                            gWordEvt = 0
                            EtatDP = "DEMARRAGEDP"
                        ElseIf FileStr = "DEMARRAGEDV" And NameStr = lNameDoc Then
                            Dim lDtRepStr As String
                            VBGetNameLocal(lDtRepStr, gpxGlo, 24)
                            gMd5DtRep = CrypterEnMD5(lDtRepStr)

                            gWordEvt = 0
                            EtatDP = "DEMARRAGEDP"
                        ElseIf FileStr = "INSERTLEGAL1" And NameStr = lNameDoc Then
                            ' The specific INSERT commands are tested before the generic INSERT
                            ' branch. The generic branch would otherwise catch them, since their
                            ' names also start with INSERT.
                            InsertClauseRtf("\L\LF\LEGAL1", "LEGAL1", True, 0)
                            gWordEvt = 0
                        ElseIf FileStr = "INSERTLEGAL2" And NameStr = lNameDoc Then
                            InsertClauseRtf("\L\LF\LEGAL2", "LEGAL2", True, 0)
                            gWordEvt = 0
                        ElseIf FileStr = "INSERTMOB" And NameStr = lNameDoc Then
                            InsertMobilier()
                            gWordEvt = 0
                        ElseIf FileStr = "MODIFIERVAR" And NameStr = lNameDoc Then
                            ModifierVariable(EvtArgs(0))
                            gWordEvt = 0
                        ElseIf FileStr?.StartsWith("INSERT") And NameStr = lNameDoc Then
                            ' Drops "INSERT" and the character after it. For example, "INSERT
                            ' \A\B\NOM" gives the path "\A\B\NOM" and the clause name "NOM".
                            Dim lInsert As String = FileStr.Substring(7)
                            Dim lNomClause As String = lInsert.Substring(lInsert.LastIndexOf("\") + 1)
                            ' on relance la macro par un fichier du répertoire Evt
                            InsertClauseRtf(lInsert, lNomClause, True, 0)
                            gWordEvt = 0
                        ElseIf FileStr = "SUITEDIV" AndAlso gIsActeSigne = 1 Then
                            WriteTrace("Acte signé pas de RAO Possible.")
                            gWordEvt = 0
                        ElseIf FileStr = "FORCEDEMARRAGERAO" AndAlso NameStr = lNameDoc Then
                            ' The first forced start opens the modification tab directly. A later
                            ' one resets the flag and reselects the tab through its button.
                            If gNewRaoDejaFaite = 0 Then
                                gwNewRao.btnOngletModification.Selectionner(False)
                                gwNewRao.OngletVar1.Visible = False
                                gwNewRao.OngletModele1.Visible = False
                                gwNewRao.OngletRaoVisu1.Visible = False
                                gwNewRao.OngletRaoModif1.Visible = True
                                gwNewRao.OngletRaoModif1.Charger(True)

                            Else
                                gNewRaoDejaFaite = 0
                                gwNewRao.btnOngletModification.Deselectionner()
                                gwNewRao.btnOngletModification.Selectionner(True)
                            End If
                        ElseIf (FileStr = "SUITEDP" Or FileStr = "SUITEDV" _
                            Or FileStr = "SUITEDIV") AndAlso NameStr = lNameDoc Then
                            log.Info("log1")
                            VBCGetDtRep(gpxGlo)
                            log.Info("log2")

                        ElseIf FileStr <> "FORCEDEMARRAGERAO" And FileStr <> "DEMARRAGERAO" _
                            And FileStr <> "SUITEDP" And FileStr <> "SUITEDV" _
                            And FileStr <> "SUITEDIV" Or NameStr <> lNameDoc _
                            Or gIsAuthenticDoc = 0 Then
                            gWordEvt = 0
                        Else

                            Cursor.Current = Cursors.WaitCursor
                        End If
                    End If
                Else
                    gWordEvt = 0
                End If
            Else
                gWordEvt = 0
            End If


        End If
    End Sub

    '__________________________________________________________________________
    Public Function RunProcess(ByVal pFileName As String, ByVal pArguments As String) As Process
        ' Starts the process and returns it at once, without waiting for it to exit.
        Dim lProcess As New Process
        lProcess.StartInfo.FileName = pFileName
        lProcess.StartInfo.Arguments = pArguments
        lProcess.Start()
        Return lProcess
    End Function

    '__________________________________________________________________________
    Public Function AllerAuMenu(ByVal lNomMenu As String, ByVal lIndex As Integer) As Boolean
        ' If neither menu tab is visible, the modification tab is selected first. The call then
        ' goes to whichever tab is visible, and False comes back when neither is.
        If gwNewRao.OngletRaoVisu1.Visible = False And gwNewRao.OngletRaoModif1.Visible = False Then
            gwNewRao.btnOngletModification.Selectionner(True)
        End If

        If gwNewRao.OngletRaoVisu1.Visible = True Then
            Return gwNewRao.OngletRaoVisu1.AllerAuMenuVisu(lNomMenu, lIndex)
        ElseIf gwNewRao.OngletRaoModif1.Visible = True Then
            Return gwNewRao.OngletRaoModif1.AllerAuMenuModif(lNomMenu, lIndex)
        End If
        Return False
    End Function

    Public ReadOnly Property FormatNbPages As Integer
        Get
            ' Read once and cached. The variable value is converted to Integer, and a failed
            ' conversion caches 1.
            If gFormatNbPages = -1 Then
                Try
                    gFormatNbPages = GetVariable(":S_73.1")
                Catch ex As Exception
                    gFormatNbPages = 1
                End Try
            End If
            Return gFormatNbPages
        End Get
    End Property

    Public Sub enregistrerNbPage()
        Try
            ' Runs Word's page-numbering macro with the cached format. A failure is traced and
            ' does not stop the save.
            gMonWord.Run("NombrePagesAutomatique", FormatNbPages)
        Catch ex As Exception
            WriteTrace("ECHEC du calcul automatique du nombre de pages : " & ex.Message)
        End Try
    End Sub

End Module
