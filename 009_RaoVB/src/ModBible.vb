' Handles personal clauses and sub-outline expansion for the drafting session, with all state held
' in shared globals. InitTabClausePerso loads the personal clause list into the paired arrays
' gTabClausePerso and gTabTypePerso. MacroBible uses those arrays to resolve the {path:name} tag
' found in the Word document and launches the external clause editor, waiting for it to exit. When
' a flag file signals success, it reloads the list and rewrites the matching clause fields through
' an RTF round trip of the whole document. TraiteFactorisation recursively expands #<...># include
' lines from block files. InsertSousArbor and RestaureSousArbor swap the outline file with its
' expanded form.
Imports System.IO
Imports vb = Microsoft.VisualBasic
Imports System.Text
Imports System.Windows.Forms
Imports System.Diagnostics
Imports Authentic.Rao.Arbor
Imports Authentic.Rao.Data.IO
Imports Authentic.Rao
Imports Authentic.Utile
Imports Authentic.Rao.Aglae
Imports Authentic.Data.Rao
Imports Authentic.Aglae.Data.Rao
Imports Authentic.Rao.Data
Imports Authentic.Rao.Word.ModDalvanex
Imports Authentic.Word
Imports Authentic.Outils
Imports Word = Microsoft.Office.Interop.Word

Friend Module ModBible
    Dim log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModBible))
    ''' <summary>
    ''' Rebuilds gTabClausePerso and gTabTypePerso from the personal clause list file, one entry per
    ''' non-blank line. On a load failure gNbClausePerso becomes -1 and the table holds a single
    ''' Nothing element, so callers must test the count rather than the array. A non-empty file
    ''' always leaves the two arrays the same length, so one index gives both a clause key and its
    ''' type.
    ''' </summary>
    Public Sub InitTabClausePerso()
        Dim LocalClauses As String = ""
        Dim StrClausesAvecDoublons As String
        Dim i As Integer
        Dim pos As Integer

        Try
            Dim fiClause As FileInfo = gRaoFileProvider.EtudeProvider.GetListeClausesPerso(True).FileInfo
            ' The file is decoded as Latin-1 (code page 28591). Any exception from locating or
            ' reading it lands in the Catch below.
            LocalClauses = FileHelper.GetFic(fiClause.FullName, System.Text.Encoding.GetEncoding(28591))
        Catch
            ModTrace.WriteTrace("erreur Chargement clauses Persos")
            gNbClausePerso = -1
            gTabClausePerso = New String(0) {}
            Exit Sub
        End Try

        If LocalClauses <> "" Then
            'Suppression des trous
            Do
                ' The inner loop collapses CRLF CRLF into CRLF until nothing changes, so any run
                ' of blank lines shrinks to one break; e.g. "a" CRLF CRLF CRLF "b" becomes "a"
                ' CRLF "b". The outer Do ... Loop Until True runs its body exactly once.
                StrClausesAvecDoublons = LocalClauses
                LocalClauses = ""
                Do Until StrClausesAvecDoublons = LocalClauses
                    LocalClauses = StrClausesAvecDoublons
                    StrClausesAvecDoublons = LocalClauses.Replace(vbCrLf & vbCrLf, vbCrLf)
                Loop
                ' Lone CR is then the only separator, which is what the split below expects.
                LocalClauses = LocalClauses.Replace(vbCrLf, vbCr)
            Loop Until True

            ' After collapsing, at most one leading CR can remain (a file that starts with a blank
            ' line). Dropping it keeps entry 0 from being empty.
            If LocalClauses(0) = vbCr Then LocalClauses = LocalClauses.Substring(1)
            gTabClausePerso = StringEx.Split(LocalClauses, vbCr, StringSplitOptions.None)
            ' A trailing line break produces one empty last element; trimming it keeps
            ' gNbClausePerso equal to the number of real entries.
            If gTabClausePerso(gTabClausePerso.Length - 1) = "" Then ReDim Preserve gTabClausePerso(gTabClausePerso.Length - 2)
            gNbClausePerso = gTabClausePerso.Length
            ' Sized in step with gTabClausePerso. MacroBible reads gTabTypePerso at the index
            ' Array.IndexOf returns in gTabClausePerso.
            ReDim gTabTypePerso(gNbClausePerso - 1)
            For i = 0 To gNbClausePerso - 1
                If gTabClausePerso(i) = "" Then Continue For
                gTabTypePerso(i) = 0
                ' pos > 0 requires the underscore to come after the first character. Entries
                ' without one keep their raw text and type 0. Substring(pos) takes everything from
                ' the first underscore, so "B12:a_x_s" yields "_x_s" and falls into Case Else with
                ' type 0.
                pos = gTabClausePerso(i).IndexOf("_")
                If pos > 0 Then
                    Select Case gTabClausePerso(i).Substring(pos)
                        Case "_d"
                            gTabTypePerso(i) = 0
                        Case "_s"
                            gTabTypePerso(i) = 1
                        Case "_o"
                            gTabTypePerso(i) = 2
                        Case Else
                    End Select
                    gTabClausePerso(i) = gTabClausePerso(i).Substring(0, pos)
                    ' Turns the entry into the key form MacroBible builds: "B12:Clause_s" gets
                    ' type 1, is cut to "B12:Clause", then becomes "/B/B12/Clause".
                    gTabClausePerso(i) = "/" & gTabClausePerso(i).Substring(0, 1) & "/" & gTabClausePerso(i).Replace(":", "/")
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Loads the outline for the nature ("RAO" asks for revision "LAST") or the product, refreshes
    ''' the personal clause model, then starts the external editor with the session's command-line
    ''' arguments. It does not wait for the editor to exit.
    ''' </summary>
    Public Sub Bible(typeProd As String, nature As String)
        Select Case typeProd
            Case "RAO"
                gRaoFileProvider.EtudeProvider.GetArbor(nature, True, "LAST")
            Case Else
                gRaoFileProvider.EtudeProvider.GetProduit(nature, True)
        End Select

        'V.4.6.0 18/10 : On doit pouvoir accéder à toutes les clauses persos lors de la factorisation de sous-arbor 
        gRaoFileProvider.EtudeProvider.GetModeleClausesPerso(True)

        ' A failed launch is only traced; the caller receives no error.
        Try
            Dim pProcess As New Process()
            pProcess.StartInfo.FileName = "C:\Pelvimex\Authentic\exe\BiblePersonnaliser.exe"
            pProcess.StartInfo.Arguments = gCmdArgsLigne

            pProcess.Start()
        Catch ex As Exception
            ModTrace.WriteTrace(ex.Message)
        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '   Integration du texte dans le compte-rendu
    '
    '   V 2.01 - Version du 23/08/07
    '-------------------------------------------------------------------------------
    Public Sub MacroBible()
        ModTrace.WriteTrace("MacroBible")
        Dim ClauseName As String
        Dim tempAglaetexte As String
        Dim tempAglaetexteArbor As String
        Dim CondExisteDxS As Integer
        Dim pProcessBible As Process
        Dim tabinsertnomclause() As String
        Dim tmpRtf As String
        Dim v_selstart As Integer
        Dim v_selfinstart As Integer
        Dim v_selendstart As Integer
        Dim v_seladdin As Integer

        Dim ClauseNomWithPath As String
        Dim ClauseNum As Integer
        Dim ClauseTmp As String
        Dim varcontent As String

        Dim v_selectiop As Word.Range

        Dim w_viewtype As Word.WdViewType

        Dim aPath As String
        Dim aServer As String
        Dim aLogin As String
        Dim aPwd As String

        Dim i As Integer
        Dim IsAutoNumber As Integer
        Dim tmpStatusLigneD As Integer

        ' Saves the user's selection, collapses it to its start and runs the Word macro RaoFind
        ' forward with wrapping on the pattern for a {...} tag. Its return value is treated as the
        ' tag text, and the saved range is reselected afterwards so the visible selection is
        ' unchanged.
        v_selectiop = gActe0Doc.ActiveWindow.Selection.Range
        gActe0Doc.ActiveWindow.Selection.End = gActe0Doc.ActiveWindow.Selection.Start
        ClauseName = gMonWord.Run("RaoFind", "[{]*[}]",
                                           True, "", False, Word.WdFindWrap.wdFindContinue, False, False)
        Application.DoEvents()

        v_selectiop.Select()

        ModTrace.WriteTrace("ClauseName : " & ClauseName)

        If ClauseName.IndexOf("{") > -1 And ClauseName.IndexOf(":") > -1 And ClauseName.IndexOf("}") > -1 Then
            ClauseNomWithPath = ClauseName.Substring(1, ClauseName.IndexOf(":") - 1)
            ClauseName = ClauseName.Substring(ClauseName.IndexOf(":") + 1)
            ClauseName = ClauseName.Substring(0, ClauseName.Length - 1)

            varcontent = ""

            ClauseNum = 0
            ' Builds the same key shape as InitTabClausePerso: "/" + first letter + "/" + path +
            ' "/" + name, e.g. "/B/B12/Clause".
            ClauseTmp = "/" & ClauseNomWithPath.Substring(0, 1) & "/" & ClauseNomWithPath & "/" & ClauseName

            ' A suffix maps to ClauseNum in the reverse of the type codes: _o gives ClauseNum 1
            ' (type 2), _s gives ClauseNum 2 (type 1). In both cases the key is built without the
            ' suffix.
            If ClauseName.EndsWith("_o") Then
                ClauseNum = 1
                ClauseTmp = "/" & ClauseNomWithPath.Substring(0, 1) & "/" & ClauseNomWithPath & "/" & ClauseName.Substring(0, ClauseName.Length - 2)
            End If
            If ClauseName.EndsWith("_s") Then
                ClauseNum = 2
                ClauseTmp = "/" & ClauseNomWithPath.Substring(0, 1) & "/" & ClauseNomWithPath & "/" & ClauseName.Substring(0, ClauseName.Length - 2)
            End If
            ' If the unsuffixed key is not in the personal list, the suffix is dropped and
            ' ClauseNum reset to 0, so the editor receives the base name. A Nothing table counts
            ' as not found.
            CondExisteDxS = -1
            If Not gTabClausePerso Is Nothing Then CondExisteDxS = Array.IndexOf(gTabClausePerso, ClauseTmp)
            If CondExisteDxS < 0 Then
                If ClauseNum <> 0 Then
                    ClauseNum = 0
                    ClauseName = ClauseName.Substring(0, ClauseName.Length - 2)
                End If
            End If

            ' Fills aPath, aServer, aLogin and aPwd by reference from the global parameters, using
            ' selector 5.
            ModFtp.VBGetParamsFtp(aPath, aServer, aLogin, aPwd, gpxGlo, 5)
            aPwd = aPwd.Replace("\", "/")
            pProcessBible = New Process()
            Try
                w_viewtype = gActe0Doc.ActiveWindow.ActivePane.View.Type
                'Mise à jour BP (à vide pour l'instant) : cf. Gescab, BiblePersonnaliser
                gRaoFileProvider.EtudeProvider.GetModeleClausesPerso(True)

                ModTrace.WriteTrace("Demarrage BiblePersonnaliser.exe")
                pProcessBible.StartInfo.FileName = "C:\Pelvimex\Authentic\exe\BiblePersonnaliser.exe"
                ' Pipe-separated arguments: "MACROS|B12|Clause|path|server|login". varcontent is
                ' empty, so the clause name is followed directly by the next separator.
                pProcessBible.StartInfo.Arguments = "MACROS|" & ClauseNomWithPath & "|" & ClauseName & varcontent & "|" & aPath & "|" & aServer & "|" & aLogin
                pProcessBible.Start()
                ' The code blocks until the editor goes idle and then exits. WaitForInputIdle
                ' throws for a process without a window, and that exception reaches the outer
                ' Catch.
                pProcessBible.WaitForInputIdle()
                pProcessBible.WaitForExit()
                ' The flag file's presence is the editor's success signal. It is deleted so a
                ' later run does not see it again, and the list is reloaded so new clauses and
                ' changed types are visible to the steps below.
                If System.IO.File.Exists("C:\Pelvimex\Authentic\exe\Evt\okbible.txt") Then
                    ModTrace.WriteTrace("okbible")
                    ModWord.KillSecure("C:\Pelvimex\Authentic\exe\Evt\okbible.txt")
                    InitTabClausePerso()
                    ' Set to vbYes here, so the reintegration block runs whenever the flag file
                    ' was found.
                    gRetBeforeClose = vbYes

                    ' traitement de la re-integration
                    If gRetBeforeClose = vbYes Then
                        Dim CpteurCN As Integer

                        Dim tmpCNClause As Integer = -1
                        ' Strips the suffix again if ClauseNum still marks one, then rebuilds the
                        ' key from the base name.
                        If ClauseNum <> 0 Then ClauseName = ClauseName.Substring(0, ClauseName.Length - 2)
                        ClauseTmp = "/" & ClauseNomWithPath.Substring(0, 1) & "/" & ClauseNomWithPath & "/" & ClauseName
                        ModTrace.WriteTrace("  Reintegration clause :" & ClauseTmp)

                        ' ClauseNum is recomputed from the reloaded type table: type 1 (_s) gives
                        ' 2, type 2 (_o) gives 1, and anything else, including a key absent from
                        ' the list, gives 0.
                        ClauseNum = 0
                        CondExisteDxS = Array.IndexOf(gTabClausePerso, ClauseTmp)
                        If CondExisteDxS >= 0 Then
                            If gTabTypePerso(CondExisteDxS) = 1 Then ClauseNum = 2
                            If gTabTypePerso(CondExisteDxS) = 2 Then ClauseNum = 1
                        End If

                        ' Each gTabInsertNomClause entry reads like "arbor-number-\B\B12\Clause".
                        ' Entries whose text after the last "-" equals the key with backslashes
                        ' are collected into tabinsertnomclause. tmpCNClause ends as the last
                        ' index, or -1 when nothing matched.
                        For CpteurCN = 0 To gTabInsertNomClause.Length - 1
                            Dim NomClauseInsert As String = gTabInsertNomClause(CpteurCN).Substring(gTabInsertNomClause(CpteurCN).LastIndexOf("-") + 1)
                            If NomClauseInsert = ClauseTmp.Replace("/", "\") Then
                                tmpCNClause += 1
                                ReDim Preserve tabinsertnomclause(tmpCNClause)
                                tabinsertnomclause(tmpCNClause) = gTabInsertNomClause(CpteurCN)
                            End If
                        Next CpteurCN
                        If tmpCNClause > -1 Then

                            ' L107 03/09/15 Si l'ajout à la fin, l'intégration ne tient pas compte des sauts de table
                            ' L113 09/06/17 Demande de repasser le buffer entier dans le compte rendu pour conserver la notion de blokus même si difference  entre la base BiblePerso et gestion des clauses
                            ContentCopySecure(gActe0Doc)
                            tmpRtf = LitClip()
                            tmpRtf = tmpRtf.Replace(vbCrLf, "")
                            ' On ne prend pas(ou on retire) le dernier Par du buffer
                            Dim posParDernier As Integer = tmpRtf.LastIndexOf("\par")
                            If posParDernier > -1 Then
                                ' L207 30/12/18 Acceptation modele BiblePerso
                                Dim posAccoClose As Integer = tmpRtf.IndexOf("}", posParDernier)

                                posParDernier = tmpRtf.LastIndexOf("\insrsid", posParDernier)
                                If posParDernier > -1 Then
                                    posParDernier = tmpRtf.LastIndexOf("{", posParDernier)
                                    If posParDernier > -1 And posAccoClose > -1 And posAccoClose > posParDernier Then
                                        tmpRtf = tmpRtf.Remove(posParDernier, posAccoClose - posParDernier + 1)
                                    End If
                                End If
                            End If

                            'Parcours Buffer Rtf avec index 
                            Dim boolcontinue As Boolean = False
                            For i = 0 To tmpCNClause
                                ' Splits an entry at its first and last "-": "ARB-3-\B\B12\Clause"
                                ' gives arbor "ARB" and IsAutoNumber 3. A non-numeric middle makes
                                ' CInt throw, which reaches the outer Catch.
                                v_selstart = tabinsertnomclause(i).IndexOf("-")
                                v_selfinstart = tabinsertnomclause(i).LastIndexOf("-")
                                tempAglaetexteArbor = tabinsertnomclause(i).Substring(0, v_selstart)
                                IsAutoNumber = CInt(tabinsertnomclause(i).Substring(v_selstart + 1, v_selfinstart - v_selstart - 1))
                                'Explicitement avec TRUE Bloque par Condition 
                                Dim boolReplaceVarRTfOk As Boolean = True

                                ' boolReplaceVarRTfOk starts True and is tested after the call. A
                                ' clause counts as replaceable only when the RTF is non-empty and
                                ' the flag is still True.
                                tempAglaetexte = GetRtfClause(ClauseTmp, ClauseNum, 1, "", 0, "", boolReplaceVarRTfOk, False)
                                If tempAglaetexte <> "" AndAlso boolReplaceVarRTfOk Then
                                    boolcontinue = True
                                    ModTrace.WriteTrace("ReplaceVarRtf : " & ClauseTmp)
                                    tempAglaetexte = ReplaceVarRtf(tempAglaetexte, ClauseTmp.Replace("/", "\"), tempAglaetexteArbor, IsAutoNumber, 1, 0, ClauseNum, False, False, "")
                                    ' Records that a tax-calculation flag was raised during any
                                    ' replacement, so the automatic variable macro runs once after
                                    ' the paste.
                                    If gCalculFiscIn = 1 Then tmpStatusLigneD = 1

                                    ' Keeps only the field group: from the "{\field" before the
                                    ' first "ADDIN " up to, but not including, the last "}" of the
                                    ' clause RTF.
                                    v_selstart = tempAglaetexte.IndexOf("ADDIN ") + 6
                                    v_selstart = tempAglaetexte.LastIndexOf("{\field", v_selstart)
                                    v_selfinstart = tempAglaetexte.LastIndexOf("}")

                                    tempAglaetexte = tempAglaetexte.Substring(v_selstart, v_selfinstart - v_selstart)

                                    ' Locates this insertion's field in the document RTF.
                                    ' Backslashes are doubled because RTF escapes them. The
                                    ' field's end is the start of the next ADDIN field, or the
                                    ' last "}" of the document when there is none.
                                    v_seladdin = (tmpRtf.IndexOf("ADDIN " & tabinsertnomclause(i).Replace("\", "\\")))
                                    v_selstart = tmpRtf.LastIndexOf("{\field", v_seladdin)

                                    v_selendstart = tmpRtf.IndexOf("ADDIN ", v_seladdin + 6)

                                    If v_selendstart > -1 Then
                                        v_selfinstart = tmpRtf.LastIndexOf("{\field", v_selendstart)
                                    Else
                                        v_selfinstart = tmpRtf.LastIndexOf("}")

                                    End If
                                    ' If the field begins after the last \pard preceding that end,
                                    ' the end moves to just past the closing brace before it,
                                    ' keeping the cut inside the paragraph. Otherwise the cut
                                    ' stops at that \pard.
                                    If v_selstart > tmpRtf.LastIndexOf("\pard", v_selfinstart) Then
                                        v_selfinstart = tmpRtf.LastIndexOf("}", v_selfinstart) + 1
                                    Else
                                        v_selfinstart = tmpRtf.LastIndexOf("\pard", v_selfinstart)
                                    End If

                                    ' Replaces the old field span with the new clause field at the
                                    ' same position. Later iterations search the already-modified
                                    ' buffer.
                                    tmpRtf = tmpRtf.Remove(v_selstart, v_selfinstart - v_selstart)
                                    tmpRtf = tmpRtf.Insert(v_selstart, tempAglaetexte)
                                Else
                                    'controle si une proposition devant gerer une réponse en BP a été laissée vide
                                    'La passer en buffer Aglae 

                                    GotoInDoc(tabinsertnomclause(i), False)
                                    gAglaeBuffer?.AglaeBufferToDoc(False, False, False)
                                End If
                            Next i
                            ' True once at least one field was replaced. Screen updating is off
                            ' and hidden text shown while the content is deleted and the rebuilt
                            ' RTF pasted.
                            If boolcontinue Then
                                gMonWord.Application.ScreenUpdating = False

                                gActe0Doc.ActiveWindow.View.ShowHiddenText = True

                                'For RTF transfert
                                gActe0Doc.Content.Delete()
                                Dim ret As Integer = PutToClipRtf(gActe0Doc.Name, gActe0Doc.ActiveWindow, tmpRtf, "", 0)
                                ' A return of 1 is treated as a failed paste: Undo brings back the
                                ' deleted content and the user is told. Otherwise the undo history
                                ' is cleared, so the delete and paste cannot be undone separately.
                                If ret = 1 Then
                                    gActe0Doc.Undo()
                                    MsgBox("Intégration des modifications impossible", vbOKOnly, "Authen.Tic")
                                Else
                                    gActe0Doc.UndoClear()
                                    If tmpStatusLigneD = 1 Then
                                        gActe0Doc.ActiveWindow.Selection.HomeKey(Word.WdUnits.wdStory, Word.WdMovementType.wdMove)
                                        Try
                                            ActiveUserWindow()
                                            ' Failures of the macro are swallowed, and the rest of
                                            ' the reintegration continues.
                                            gMonWord.Run("RéponseAuxVariablesAutomatique", 1) 'j'ajoute 1 partout en entrée par précaution
                                        Catch
                                            ' Rend la main si le paramétrage est incomplet
                                        End Try
                                    End If

                                    ' Searches from the top for "{path:name}" with the base name
                                    ' and collapses the selection to its end, leaving the cursor
                                    ' just after the reintegrated tag.
                                    gActe0Doc.ActiveWindow.Selection.HomeKey(Word.WdUnits.wdStory, Word.WdMovementType.wdMove)

                                    gActe0Doc.ActiveWindow.Selection.Find.ClearFormatting()
                                    gMonWord.Run("RaoFind", "[{]" & ClauseNomWithPath & ":" & ClauseName & "[}]",
                                                                True, "",
                                                True,
                                                Word.WdFindWrap.wdFindContinue, False, False)
                                    gActe0Doc.ActiveWindow.Selection.Start = gActe0Doc.ActiveWindow.Selection.End
                                End If
                                ' Hidden text and screen updating are restored only on the path
                                ' that turned them off.
                                gActe0Doc.ActiveWindow.View.ShowHiddenText = False
                                gMonWord.Application.ScreenUpdating = True

                            Else
                                ' When nothing was replaced, the buffer is written once with its
                                ' third argument True instead of the full rebuild.
                                gAglaeBuffer?.AglaeBufferToDoc(False, False, True)
                            End If

                            gActe0Doc.ActiveWindow.ScrollIntoView(gActe0Doc.ActiveWindow.Selection.Range, False)
                            ' Restores the view type saved before the editor ran, since the delete
                            ' and paste can change the view.
                            gActe0Doc.ActiveWindow.ActivePane.View.Type = w_viewtype
                            gMonWord.Application.ScreenRefresh()
                        Else
                            ModTrace.WriteTrace("La clause n'est pas dans les choix de l'acte")
                        End If
                    End If
                End If
            Catch e As Exception
                ModTrace.WriteTrace("ERREUR Reintégration clause perso : " & e.Message & e.StackTrace)
            Finally
                ' pProcessBible is created before the Try, so it is always non-Nothing here and is
                ' disposed even after an exception.
                pProcessBible.Dispose()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Expands every line starting with #&lt; in aStrFic and returns aStrFic unchanged when there
    ''' is none. An include reads #&lt;Name;var=val;...&gt;# and may be followed on its line by a
    ''' condition /...\ and a group {...}. Each include line is replaced, up to its CRLF, by the
    ''' block file Name.txt after placeholder substitution, recursive expansion and marker filling.
    ''' Block files are downloaded only when aMakeTransfert is 1.
    ''' </summary>
    Public Function TraiteFactorisation(aLocalRepBloc As String, aStrFic As String, aMakeTransfert As Integer) As String
        Dim res As String = aStrFic
        Dim strPos As Integer
        Dim NomSousArbo As String
        Dim tmpStr As String
        Dim varname() As String = New String() {}
        Dim varval() As String = New String() {}
        Dim tmpLine As String

        Dim posdroiteA As Integer
        Dim posaccoA As Integer
        Dim posaccoB As Integer
        Dim cond As String
        Dim accos As String
        Dim cptString As Integer
        Dim posslash As Integer
        Dim x As Integer
        Dim y As Integer

        strPos = res.IndexOf("#<")
        If strPos < 0 Then Return res

        Do While strPos >= 0
            ' Reset for each include so variables from a previous include never leak into the next
            ' block.
            ReDim varname(-1)
            ReDim varval(-1)

            'New version 1.7.0
            Dim posFinLigne As Integer = res.IndexOf(vbCrLf, strPos)
            If posFinLigne < 0 Then posFinLigne = res.Length
            tmpLine = res.Substring(strPos, posFinLigne - strPos)

            posdroiteA = res.IndexOf(">#", strPos + 2)
            ' Example: "#<Bloc;X=1;Y=2>#" gives NomSousArbo "Bloc", varname {X, Y} and varval {1,
            ' 2}. Each pair is split on "=" and only the first two pieces are kept, so "a=b=c"
            ' yields value "b".
            NomSousArbo = res.Substring(strPos + 2, posdroiteA - strPos - 2)
            If NomSousArbo.IndexOf(";") >= 0 Then
                Dim temparr() As String = StringEx.Split(NomSousArbo, ";")
                NomSousArbo = temparr(0)
                ReDim varname(temparr.Length - 2)
                ReDim varval(temparr.Length - 2)
                For cptString = 1 To temparr.Length - 1
                    varname(cptString - 1) = StringEx.Split(temparr(cptString), "=")(0)
                    varval(cptString - 1) = StringEx.Split(temparr(cptString), "=")(1)
                Next
            End If

            'New version 1.7.0
            cond = ""
            accos = ""

            posslash = tmpLine.IndexOf("/")
            If posslash >= 0 Then
                posdroiteA = tmpLine.IndexOf("\")
                cond = tmpLine.Substring(posslash, posdroiteA - posslash + 1)
            End If

            posaccoA = tmpLine.IndexOf("{")
            If posaccoA >= 0 Then
                posaccoB = tmpLine.IndexOf("}")
                accos = tmpLine.Substring(posaccoA, posaccoB - posaccoA + 1)
            End If

            'Lecture du sous arbo
            If Not Directory.Exists(aLocalRepBloc) Then
                Directory.CreateDirectory(aLocalRepBloc)
            End If
            If Not File.Exists(aLocalRepBloc & NomSousArbo & ".txt") Then
                If aMakeTransfert = 1 Then
                    If gAsp.GetFileAvecRetour("/Model/Bloc/" & NomSousArbo & ".txt", aLocalRepBloc & NomSousArbo & ".txt", Asp.ModAsp.E_ASP_ZONE._1_modele) <> Asp.ModAsp.E_ASP_RETOUR._7_Done Then
                        If gAsp.GetFileAvecRetour("/Model/Bloc/" & NomSousArbo & ".txt", aLocalRepBloc & NomSousArbo & ".txt") <> Asp.ModAsp.E_ASP_RETOUR._7_Done Then
                            '16/07/2010 Recupere l'arbo de base sous le nom Sous-Arbo si il n'existe pas dans Aictd
                            gAsp.GetFileAvecRetourHisto(".\Arbor\" & NomSousArbo & ".txt", aLocalRepBloc & NomSousArbo & ".txt", gVersionBibleHisto)
                        End If
                    End If
                Else
                    MsgBox(aLocalRepBloc & NomSousArbo & ".txt", vbOKOnly)
                End If
            End If
            ' Block files are decoded as Latin-1, like the personal clause list.
            tmpStr = FileHelper.GetFic(aLocalRepBloc & NomSousArbo & ".txt", System.Text.Encoding.GetEncoding(28591))

            'New version 1.7.0
            If varname.Length > 0 Then
                For cptString = 0 To varname.Length - 1
                    ' Each °var° placeholder in the block gets the value given in the include,
                    ' e.g. °X° becomes "1".
                    tmpStr = tmpStr.Replace("°" & varname(cptString) & "°", varval(cptString))
                Next
            End If

            'D'abord: existe -t -il des clauses "to be converted" dans l'arbor
            Dim isolPos As Integer = tmpStr.IndexOf("§Y_")
            If isolPos >= 0 Then
                If Not System.IO.File.Exists(aLocalRepBloc & "FACTOCOMP.txt") Then
                    If aMakeTransfert = 1 Then
                        If gAsp.GetFileAvecRetour("/Model/Bloc/FACTOCOMP.txt", aLocalRepBloc & "FACTOCOMP.txt", Asp.ModAsp.E_ASP_ZONE._1_modele) <> Asp.ModAsp.E_ASP_RETOUR._7_Done Then
                            If gAsp.GetFileAvecRetour("/Model/Bloc/FACTOCOMP.txt", aLocalRepBloc & "FACTOCOMP.txt") <> Asp.ModAsp.E_ASP_RETOUR._7_Done Then
                                '16/07/2010 Recupere l'arbo de base sous le nom Sous-Arbo si il n'existe pas dans Aictd
                                gAsp.GetFileAvecRetourHisto(".\Arbor\FACTOCOMP.txt", aLocalRepBloc & "FACTOCOMP.txt", gVersionBibleHisto)
                            End If
                        End If
                    Else
                        MsgBox(aLocalRepBloc & "FACTOCOMP.txt", vbOKOnly)
                    End If
                End If

                'On remplace les vbCrLf par des vbCr
                Dim tmpFACTOCOMP As String = GetFic(aLocalRepBloc & "FACTOCOMP.txt")
                tmpFACTOCOMP = tmpFACTOCOMP.Replace(vbCrLf, vbCr)
                Dim tabokFoco() As String = tmpFACTOCOMP.Split(vbCr)
                'Numero de clause dans FACTOCOMP
                Dim numboncompFoco As Integer = tmpFACTOCOMP.IndexOf(gActe.Nature.Code.Reference & "|")
                'Numero de ligne dans FACTOCOMP
                numboncompFoco = Authentic.Utile.StringEx.Split(tmpFACTOCOMP.Substring(0, numboncompFoco), vbCr).Length - 1
                Do While isolPos >= 0
                    ' The single digit after "§Y_" is n. Every "§Y_n§" is replaced by field n+2 of
                    ' that FACTOCOMP line, split on "|", without its first 4 characters; e.g. n=1
                    ' uses field 3. The loop ends when no "§Y_" remains.
                    Dim indexFoco As Integer = tmpStr.Substring(isolPos + 3, 1)
                    tmpStr = tmpStr.Replace("§Y_" & indexFoco & "§", Split(tabokFoco(numboncompFoco), "|")(indexFoco + 2).Substring(4))
                    isolPos = tmpStr.IndexOf("§Y_")
                Loop
            End If
            'Recursivité
            tmpStr = TraiteFactorisation(aLocalRepBloc, tmpStr, aMakeTransfert)
            tmpStr = tmpStr.Replace("%/" & NomSousArbo & "\%", cond)
            tmpStr = tmpStr.Replace("%{" & NomSousArbo & "}%", accos)

            'Traitement des microconditions
            If cond = "" Then
                ' With no condition, every "%...Name_C%" marker is deleted. The removed length
                ' runs from the preceding "%" through the three characters of "_C%" after the
                ' name.
                posslash = tmpStr.IndexOf(NomSousArbo & "_C%")
                Do While posslash >= 0
                    y = tmpStr.LastIndexOf("%", posslash)
                    tmpStr = tmpStr.Remove(y, posslash - y + NomSousArbo.Length + 3)
                    posslash = tmpStr.IndexOf(NomSousArbo & "_C%")
                Loop
            Else
                cond = cond.Substring(1, cond.Length - 2)
                posslash = tmpStr.IndexOf(NomSousArbo & "_C%")
                Do While posslash >= 0

                    ' With a condition, "%textµName_C%" becomes "text" followed by the condition
                    ' without its slashes. With cond "/X\", "%abcµBloc_C%" becomes "abcX".
                    y = tmpStr.LastIndexOf("%", posslash)
                    If y < 0 Then
                        ModTrace.MsgBoxTrace("Problème de syntaxe dans le fichier " & NomSousArbo + vbCrLf +
                        tmpStr.Substring(posslash - 10, 30), vbOKOnly + vbCritical, "Rédaction interactive")
                    End If
                    posdroiteA = tmpStr.IndexOf("µ", y)

                    tmpLine = tmpStr.Substring(y + 1, posdroiteA - y - 1)
                    tmpStr = tmpStr.Remove(y, posslash - y + NomSousArbo.Length + 3)
                    tmpStr = tmpStr.Insert(y, tmpLine & cond)
                    posslash = tmpStr.IndexOf(NomSousArbo & "_C%")

                Loop
            End If
            'Traitement des microcompo
            If accos = "" Then
                ' Same scheme for groups with "_I%": markers are dropped when the include has no
                ' {...}, otherwise "%textµName_I%" becomes "text" plus the group without braces.
                posaccoA = tmpStr.IndexOf(NomSousArbo & "_I%")
                Do While posaccoA >= 0
                    x = tmpStr.LastIndexOf("%", posaccoA)
                    tmpStr = tmpStr.Remove(x, posaccoA - x + NomSousArbo.Length + 3)
                    posaccoA = tmpStr.IndexOf(NomSousArbo & "_I%")
                Loop
            Else
                accos = accos.Substring(1, accos.Length - 2)
                posaccoA = tmpStr.IndexOf(NomSousArbo & "_I%")
                Do While posaccoA >= 0

                    x = tmpStr.LastIndexOf("%", posaccoA)
                    If x < 0 Then
                        ModTrace.MsgBoxTrace("Problème de syntaxe dans le fichier " & NomSousArbo + vbCrLf +
                        tmpStr.Substring(posaccoA - 10, 30), vbOKOnly + vbCritical, "Rédaction interactive")
                    End If
                    posdroiteA = tmpStr.IndexOf("µ", x)

                    tmpLine = tmpStr.Substring(x + 1, posdroiteA - x - 1)
                    tmpStr = tmpStr.Remove(x, posaccoA - x + NomSousArbo.Length + 3)
                    tmpStr = tmpStr.Insert(x, tmpLine & accos)
                    posaccoA = tmpStr.IndexOf(NomSousArbo & "_I%")

                Loop
            End If
            ' Replaces the include from #< up to, but not including, its CRLF, so the line break
            ' stays. The search then restarts from the start, where the inserted text is already
            ' fully expanded.
            posdroiteA = res.IndexOf(vbCrLf, strPos + 2)
            If posdroiteA < 0 Then posdroiteA = res.Length
            res = res.Remove(strPos, posdroiteA - strPos)
            res = res.Insert(strPos, tmpStr)
            strPos = res.IndexOf("#<")
        Loop
        Return res
    End Function
    ''' <summary>
    ''' Fetches one block with the same three-step fallback as TraiteFactorisation: model zone,
    ''' default zone, historical version. The final result is not checked.
    ''' </summary>
    Public Sub MakeTransfert(aLocalRepBloc As String, StrSousArbor As String)
        If gAsp.GetFileAvecRetour("/Model/Bloc/" & StrSousArbor & ".txt", aLocalRepBloc & StrSousArbor & ".txt", Asp.ModAsp.E_ASP_ZONE._1_modele) <> Asp.ModAsp.E_ASP_RETOUR._7_Done Then
            If gAsp.GetFileAvecRetour("/Model/Bloc/" & StrSousArbor & ".txt", aLocalRepBloc & StrSousArbor & ".txt") <> Asp.ModAsp.E_ASP_RETOUR._7_Done Then
                '16/07/2010 Recupere l'arbo de base sous le nom Sous-Arbo si il n'existe pas dans Aictd
                Dim retour As Asp.ModAsp.E_ASP_RETOUR = gAsp.GetFileAvecRetourHisto(".\Arbor\" & StrSousArbor & ".txt", aLocalRepBloc & StrSousArbor & ".txt", gVersionBibleHisto)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the unexpanded outline as "_snoc.txt" and writes the expanded one under the original
    ''' name. File.Move throws if the target exists, hence the delete first. An error is traced, and
    ''' after the move the saved copy is put back under the original name.
    ''' </summary>
    Public Sub InsertSousArbor()

        Dim objFact As New Factorisation
        Dim deplace As Boolean = False
        Try
            If System.IO.File.Exists(gArboFileName.Replace(".txt", "_snoc.txt")) Then
                System.IO.File.Delete(gArboFileName.Replace(".txt", "_snoc.txt"))
            End If

            System.IO.File.Move(gArboFileName, gArboFileName.Replace(".txt", "_snoc.txt"))
            deplace = True

            Dim ActoTxtLoc As String = GetFic(gArboFileName.Replace(".txt", "_snoc.txt"))

            ' Expansion is done by Factorisation using the nature reference and the fixed block
            ' directory, with MakeTransfert passed as the callback that fetches missing blocks.
            ActoTxtLoc = objFact.TraiteFactorisation(gActe.Nature.Code.Reference, "C:\Pelvimex\Authentic\Bloc\", ActoTxtLoc, True, AddressOf MakeTransfert)

            SetFic(gArboFileName, ActoTxtLoc)
        Catch ex As Exception
            ModTrace.WriteTrace("InsertSousArbor : " & ex.Message)
            If deplace Then System.IO.File.Copy(gArboFileName.Replace(".txt", "_snoc.txt"), gArboFileName, True)
        End Try

    End Sub
    ''' <summary>
    ''' Undoes InsertSousArbor. The expanded file is set aside as _cons.txt, after deleting any
    ''' older one so File.Move does not fail, and the _snoc.txt copy is moved back under the
    ''' original name. Errors are swallowed.
    ''' </summary>
    Public Sub RestaureSousArbor()
        Try
            If System.IO.File.Exists(gArboFileName.Replace(".txt", "_cons.txt")) Then
                System.IO.File.Delete(gArboFileName.Replace(".txt", "_cons.txt"))
            End If
            System.IO.File.Move(gArboFileName, gArboFileName.Replace(".txt", "_cons.txt"))

            'Restaurer la sauvegarde à la place de l'actuel et la supprimer
            System.IO.File.Move(gArboFileName.Replace(".txt", "_snoc.txt"), gArboFileName)

        Catch ex As Exception

        End Try

    End Sub
    'Constantes régissant la factorisation

    Class KFactorisation

        ' Debut et fin d'une factorisation
        Public Const KIncludeStart As String = "#<"
        Public Const KIncludeEnd As String = ">#"
        Public Const KIncludeParamSeparator As String = ";"
        Public Const KIncludeParamOperator As String = "="
        ''' <summary>
        ''' Delimiters of the condition that may follow an include on its line, e.g. /C1\.
        ''' TraiteFactorisation uses the same literals inline.
        ''' </summary>
        Public Const KIncludeStartCond As String = "/"
        Public Const KIncludeEndCond As String = "\"
        Public Const KIncludeStartIncomp As String = "{"
        Public Const KIncludeEndIncomp As String = "}"
        ''' <summary>
        ''' Markers inside a block that receive the including line's condition or group text with
        ''' its delimiters.
        ''' </summary>
        Public Const KFactoCondStart As String = "%/"
        Public Const KFactoCondEnd As String = "\%"
        Public Const KFactoIncompStart As String = "%{"
        Public Const KFactoIncompEnd As String = "}%"

        ''' <summary>
        ''' Separates the kept text from the block name in markers like %textµName_C% and
        ''' %textµName_I%.
        ''' </summary>
        Public Const KFactoCondIncompParamSeparator As String = "µ"
        Public Const KFactoCondParamStart As String = "%"
        Public Const KFactoCondParamEnd As String = "_C%"
        Public Const KFactoIncompParamStart As String = "%"
        Public Const KFactoIncompParamEnd As String = "_I%"
        ''' <summary>
        ''' Placeholder §Y_n§, with a single digit n, filled from a field of the matching
        ''' FACTOCOMP.txt line.
        ''' </summary>
        Public Const KFactocompStart As String = "§Y_"
        Public Const KFactocompEnd As String = "§"
    End Class


End Module
