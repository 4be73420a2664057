' Runs a menu-by-menu session against a Word document, in which each answer inserts, removes or
' repositions clause blocks through Word macros run by gMonWord, and keeps the interface lists on
' the main window in step. The central shared state is gTabInsertNomClause, an ordered array of
' "menu-index-clause" names that mirrors the add-in fields of the document.
' RemplirTableauDeClauses rebuilds that array from the document RTF, and the Add, Insert and
' Remove helpers keep it aligned after each Word change. NewTraiteEvent acts on the event code
' held in the native gpxRao structure and compares the table with the last menu answered
' (gNewLastMenuRao/gNewLastIndexRao), rebuilding the document from a chosen point when the order
' disagrees. NewTraiteTache turns native task codes into event codes or screen actions, and
' BoucleAttenteReponse pumps messages until an event code is set. Every native string copied here
' with Marshal is freed right after the copy, so each native fill can be read only once.
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports ClauseSpecifiqueAvance
Imports Common.Logging
Imports Authentic.Rao.Aglae
Imports Authentic.Rao.Data.IO.Models

Module ModNewRao
    Private log As ILog = LogManager.GetLogger(GetType(ModNewRao))

    Public gNomNature As String

    Public gNewInterfaceProd As Boolean = False
    Public gNewInterfaceType As String = ""

    Public gNewInitListeVisuRao As Boolean = False

    Public gNewReconstrMajJuridique As Boolean = False

    ''' <summary>
    ''' Holds "menu-index" keys, for example "M-2", of flagged menus. AjouterFlagRao and
    ''' SupprimerFlagRao keep each key at most once. ExportFlagRao writes one key per line, and
    ''' importFlagRao appends lines back without clearing the list first.
    ''' </summary>
    Public gNewListeFlag As New ArrayList
    Public gNewRecupHasBeenMade As Boolean = False

    Public gNewRaoDejaFaite As Integer = 0
    ''' <summary>
    ''' Nothing here is Date's default value. ControleSauvegardeAutomatique treats it as "no save
    ''' yet" and starts the ten-minute count from its first call.
    ''' </summary>
    Public gHeureDerniereSauvegardeAuto As Date = Nothing
    Public gHeureDerniereSauvegarde As Date = Nothing

    ''' <summary>
    ''' The three lists live on tabs of the main window gwNewRao, so these properties only work once
    ''' that window and its tabs exist. ListeRaoModif is the one this module fills and trims during
    ''' a session.
    ''' </summary>
    Public ReadOnly Property ListeRaoModif As ListeRao
        Get
            Return gwNewRao.OngletRaoModif1.laraoModif
        End Get
    End Property

    Public ReadOnly Property ListeRaoVisu As ListeRao
        Get
            Return gwNewRao.OngletRaoVisu1.larao
        End Get
    End Property

    Public ReadOnly Property ListeRaoProd As ListeRao
        Get
            Return gwNewRao.OngletProd1.laraoprod
        End Get
    End Property

    Public KCouleurFondPartiePlus As Color = Color.FromArgb(221, 221, 221)
    Public KCouleurFontPartiePlus As Color = Color.FromArgb(17, 42, 55)

    Public KCouleurFondPartieMoins As Color = Color.FromArgb(85, 85, 85)
    Public KCouleurFontPartieMoins As Color = Color.FromArgb(255, 255, 255)

    Public KCouleurFondTitre As Color = Color.FromArgb(34, 116, 71)
    Public KCouleurQuestionAuto As Color = Color.FromArgb(17, 42, 55)
    Public KCouleurQuestion As Color = Color.FromArgb(17, 42, 55)
    Public KCouleurReponse As Color = Color.FromArgb(42, 87, 154)
    Public KCouleurReponseFlag As Color = Color.FromArgb(162, 18, 0)
    Public KCouleurReponseImport As Color = Color.FromArgb(94, 141, 0)

    Public KCouleurBordureOnglet As Color = Color.FromArgb(17, 42, 55)
    Public KCouleurFondOnglet As Color = Color.FromArgb(17, 42, 55)
    Public KCouleurFondOngletSelection As Color = Color.FromArgb(238, 238, 238)
    Public KCouleurFontOnglet As Color = Color.FromArgb(255, 255, 255)
    Public KCouleurFontOngletSelection As Color = Color.FromArgb(0, 0, 0)

    Public KCouleurSelection As Color = Color.Yellow

    Public KCouleurTitre As Color = Color.FromArgb(41, 86, 110)


    ''' <summary>
    ''' Les menus suivants sont traités par des actions utilisateur. 
    ''' On force la sélection automatique de la première réponse sauf quand ForceEvt = 0 ou le booleen gMenuSuivantRao est False
    ''' </summary>
    Public gNewMenuSuivantRao As Boolean = False

    ''' <summary>
    ''' Les menus suivants sont traités par des actions utilisateur. 
    ''' On force la sélection automatique de la première réponse
    ''' </summary>
    Public gNewMenuSuivantInterface As Boolean = False

    ''' <summary>
    ''' gForceEvt != 0 lorsque l'on force une saisie (Actions utilisateur)
    ''' </summary>
    Public gNewForceEvt As Integer = 0

    ''' <summary>
    ''' True only while BoucleAttenteReponse is waiting, from just before its file watcher starts
    ''' until the event code turns non-zero.
    ''' </summary>
    Public gNewEnAttenteReponse As Boolean = False

    ''' <summary>
    ''' When 1, task 2 in NewTraiteTache compares the current menu with gNewForceModifierMenuNomMenu
    ''' and gNewForceModifierMenuNumIdx. On a match it shows that menu for editing instead of
    ''' turning the task into event 1.
    ''' </summary>
    Public gNewForceModifierMenu As Integer = 0
    Public gNewForceModifierMenuNumPartie As Integer
    Public gNewForceModifierMenuNomMenu As String
    Public gNewForceModifierMenuPosMenu As Integer
    Public gNewForceModifierMenuNumIdx As Integer

    ''' <summary>
    ''' History of "menu-index" keys visited in the current session. SetLastMenuIndex appends to it
    ''' and event 4 recreates it empty, so it must exist before SetLastMenuIndex runs.
    ''' ControleClausesEnTropApresRao uses it to find menus whose fields remain in the document but
    ''' which were never visited.
    ''' </summary>
    Public gNewTabNomClausesHisto As ArrayList
    ''' <summary>
    ''' Last menu and index answered in the session. Positioning calls insert new clauses right
    ''' after this menu's block, and the order checks compare it with the entry just before the
    ''' current menu in gTabInsertNomClause.
    ''' </summary>
    Public gNewLastMenuRao As String
    Public gNewLastIndexRao As Integer

    ''' <summary>
    ''' Created the first time NewSupprimeMenuRao saves a removed clause, then reused, so clauses
    ''' removed by later deletions collect in the same window.
    ''' </summary>
    Public gNewFenClausesSuppr As FenClausesSuppr

    ''' <summary>
    ''' Activates the document window and runs the Word macro of the same name. Only a return of 1
    ''' counts as success, and only then is the hidden window resynchronised, so callers can branch
    ''' on the Boolean.
    ''' </summary>
    Function NewPosBeforeAddIn(pDoc As Word.Document, ByVal pNomMenu As String, ByVal pIndex As Integer) As Boolean
        WriteTrace("PosBeforeAddIn : " & pNomMenu & "-" & pIndex)
        gActe0Win.Activate()
        If gMonWord.Run("PosBeforeAddIn", pDoc, pNomMenu, pIndex) = 1 Then
            SynchroHiddenWindow()
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Asks Word to put the insertion point just after the block of pNomMenu-pIndex, so the next
    ''' inserted clauses land there. A False result leaves the choice to the caller: event 1 then
    ''' skips insertion, while most other callers ignore the result.
    ''' </summary>
    Function NewPosAfterClauseName(pDoc As Word.Document, ByVal pNomMenu As String, ByVal pIndex As Integer) As Boolean
        WriteTrace("NewPosAfterClauseName : " & pNomMenu & "-" & pIndex)
        gActe0Win.Activate()
        If gMonWord.Run("PosAfterClauseName", pDoc, pNomMenu, pIndex) = 1 Then
            SynchroHiddenWindow()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Overload for the current menu. It asks the native side for the menu name and index, then
    ''' positions in the main document.
    ''' </summary>
    Function NewPosAfterClauseName() As Boolean
        Dim lNomMenu As String
        Dim lNumIdx As Integer

        ModC.GetMenuNomIdx(gpxRao)
        ' The name is copied before FreeCoTaskMem releases the native string, so VbMenuNom must
        ' not be read again until the next GetMenuNomIdx.
        lNomMenu = Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuNom)
        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuNom)
        lNumIdx = gpxRao.VBCIndex.VbIdxNum

        Return NewPosAfterClauseName(gActe0Doc, lNomMenu, lNumIdx)
    End Function

    ''' <summary>
    ''' Removes the index fields in Word first and only then from gTabInsertNomClause. If the macro
    ''' throws, the table is left as it was and the error is only traced.
    ''' </summary>
    Sub NewSupprimeIndexRao(ByVal pNomIndex As String)
        WriteTrace("Suppression Index : " & pNomIndex)

        Try
            gMonWord.Run("SupprimeIndex", pNomIndex)
            RemoveIndexInTab(pNomIndex)
        Catch ex As Exception
            WriteTrace("ERREUR de la suppression de l'index : " & pNomIndex)
            WriteTraceException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same as NewSupprimeIndexRao but limited to one index number. The table is pruned with
    ''' RemoveIndexInTabNumIdx, which also drops the entries that follow that number's marker.
    ''' </summary>
    Sub NewSupprimeIndexNumRao(ByVal pNomIndex As String, ByVal pNumIndex As Integer)
        WriteTrace("Suppression Index Num: " & pNomIndex & "-" & pNumIndex)
        Try
            gMonWord.Run("SupprimeIndexNum", pNomIndex, pNumIndex)
            RemoveIndexInTabNumIdx(pNomIndex, pNumIndex)
        Catch ex As Exception
            WriteTrace("ERREUR de la suppression de l'index : " & pNomIndex)
            WriteTraceException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Takes a "menu-index" key and splits it at the first dash: "ABC-3" gives menu "ABC" and index
    ''' 3, then the two-argument overload does the work. A key without a dash, or with a non-numeric
    ''' index, makes Substring or CInt throw; the exception is caught and traced.
    ''' </summary>
    Sub NewSupprimeMenuRao(ByVal pAddin As String)
        WriteTrace("Suppression Addin : " & pAddin)


        Try
            Dim lNomMenu As String = pAddin.Substring(0, pAddin.IndexOf("-"))
            'Suppression -n° dans cas sup menu
            Dim lIndex As Integer = CInt(pAddin.Substring(lNomMenu.Length + 1, pAddin.Length - lNomMenu.Length - 1))
            NewSupprimeMenuRao(lNomMenu, lIndex)
        Catch ex As Exception
            WriteTrace("ERREUR de la suppression de l'addin : " & pAddin)
            WriteTraceException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the clause block of one menu occurrence. Before Word removes it, each named clause
    ''' of the block whose content can be fetched is saved in three ways: its RTF goes into the
    ''' gTabMemNomClause/gTabMemValClause memory, it goes into the removed-clauses window, and the
    ''' calculation fields inside it get their variable marked.
    ''' </summary>
    Sub NewSupprimeMenuRao(ByVal pNomMenu As String, ByVal pIndex As Integer)
        WriteTrace("Suppression Menu : " & pNomMenu & "-" & pIndex)
        MemoSwitchAff(True)
        Try
            Try
                Dim lTabNomClause() As String
                ' lTabNomClause refers to the same array as gTabInsertNomClause. Nothing edits the
                ' table until after the loop, where RemoveMenuInTab replaces it with a new array.
                lTabNomClause = gTabInsertNomClause

                For Each lNomClause As String In lTabNomClause
                    ' The trailing dash keeps "M-1-" from matching "M-12-x". Entries ending in
                    ' "-." are skipped.
                    If lNomClause.StartsWith(pNomMenu & "-" & pIndex & "-") _
                        AndAlso Not lNomClause.EndsWith("-.") Then

                        ' The clipboard RTF is read right after a return of 1, so the macro is
                        ' expected to leave the clause content there.
                        If CInt(gMonWord.Run("GetContenuClause", lNomClause)) = 1 Then

                            Dim lContenuRtfAvecSuppr As String = GetClipRtf()
                            Dim lNomClauseAvecSuppr As String = lNomClause

                            Dim lIdxPlace As Integer
                            Try
                                ' Line breaks are stripped so that patterns split across RTF lines
                                ' can still be found with IndexOf.
                                Dim lContenuRtfAvecSupprIci As String = lContenuRtfAvecSuppr.Replace(vbCrLf, "")
                                Dim lPosCalc As Integer = lContenuRtfAvecSupprIci.IndexOf("""calcul.doc"" \\o ""(CALCUL)""")
                                While lPosCalc >= 0
                                    Dim lPosFinCalc As Integer = lContenuRtfAvecSupprIci.IndexOf("{\fldrslt", lPosCalc)
                                    Dim lFinSequence As Integer = FinSequenceRtf(lContenuRtfAvecSupprIci, lPosFinCalc)
                                    ' "{\fldrslt" is 9 characters and is followed by a space,
                                    ' hence +10. What lies between that point and the end of the
                                    ' group found by FinSequenceRtf is the field's shown result,
                                    ' which is then rendered to plain text through a temporary
                                    ' RichTextBox.
                                    Dim lStrValNumCalcul As String = lContenuRtfAvecSupprIci.Substring(lPosFinCalc + 10, lFinSequence - lPosFinCalc - 10)
                                    lStrValNumCalcul = lStrValNumCalcul.Replace("\v\", "\")
                                    Dim lRBoxCalcul As New RichTextBox
                                    lRBoxCalcul.Rtf = gStrDebClause & lStrValNumCalcul & "}"
                                    lStrValNumCalcul = lRBoxCalcul.Text
                                    lRBoxCalcul.Dispose()
                                    ' Only a canonical integer passes: "12" equals
                                    ' CStr(CInt("12")), while "012" does not. Text that is not a
                                    ' number makes CInt throw, which leaves the While through the
                                    ' empty Catch and stops scanning the rest of this clause.
                                    If lStrValNumCalcul = CStr(CInt(lStrValNumCalcul)) Then
                                        Dim lIdxCalcul As Integer = Array.IndexOf(gTabNumCalcul, lStrValNumCalcul)
                                        If lIdxCalcul >= 0 Then
                                            ' The matching calculation variable gets the "$$$"
                                            ' prefix once. The StartsWith test keeps repeated
                                            ' deletions from stacking the prefix.
                                            If gTabVarCalcul(lIdxCalcul).StartsWith("$$$") = False Then
                                                gTabVarCalcul(lIdxCalcul) = "$$$" & gTabVarCalcul(lIdxCalcul)
                                            End If
                                        End If
                                    End If
                                    lPosCalc = lContenuRtfAvecSupprIci.IndexOf("""calcul.doc"" \\o ""(CALCUL)""", lPosCalc + 1)
                                End While
                            Catch ex As Exception

                            End Try
                            ' gTabMemNomClause and gTabMemValClause are parallel arrays whose last
                            ' used index is gNbMemClause. An existing entry is overwritten only
                            ' when the new RTF has non-empty plain text, so deleting an already
                            ' emptied block keeps the content saved earlier. A new name grows both
                            ' arrays by one slot.
                            lIdxPlace = Array.IndexOf(gTabMemNomClause, lNomClauseAvecSuppr)
                            If lIdxPlace >= 0 Then
                                If RtfToTxt(lContenuRtfAvecSuppr) <> "" Then
                                    gTabMemValClause(lIdxPlace) = lContenuRtfAvecSuppr
                                End If
                            Else
                                gNbMemClause += 1
                                ReDim Preserve gTabMemValClause(gNbMemClause), _
                                                gTabMemNomClause(gNbMemClause)
                                gTabMemValClause(gNbMemClause) = lContenuRtfAvecSuppr
                                gTabMemNomClause(gNbMemClause) = lNomClauseAvecSuppr
                            End If

                            ' The window is placed near the bottom-right of the screen that
                            ' contains point (0,0). For a 1920x1080 screen and a 400x300 window,
                            ' Left = 1920-400-20 = 1500 and Top = 1080-300-55 = 725.
                            If gNewFenClausesSuppr Is Nothing Then
                                gNewFenClausesSuppr = New FenClausesSuppr
                                Dim rectangle As Rectangle = Screen.GetBounds(New Point(0, 0))
                                gNewFenClausesSuppr.Left = rectangle.Width - gNewFenClausesSuppr.Width - 20
                                gNewFenClausesSuppr.Top = rectangle.Height - gNewFenClausesSuppr.Height - 55
                            End If

                            ' Each saved clause is also listed in the removed-clauses window with
                            ' its menu, index and RTF.
                            gNewFenClausesSuppr.AjouterClause(lNomClause, pNomMenu, pIndex, lContenuRtfAvecSuppr)


                        End If

                    End If
                Next

            Catch ex As Exception
                WriteTrace("Erreur dans la gestion des clauses supprimées")
                WriteTraceException(ex)
            End Try

            ' Runs even when saving the clauses failed, because the inner Try swallows those
            ' errors. The table is updated only after the macro returns without throwing.
            gMonWord.Run("SupprimeClauseName", pNomMenu, pIndex)
            RemoveMenuInTab(pNomMenu, pIndex)
            SynchroHiddenWindow()
        Catch ex As Exception
            WriteTrace("ERREUR de la suppression du menu : " & pNomMenu)
            WriteTraceException(ex)
        End Try
        MemoSwitchAff(False)
    End Sub

    ''' <summary>
    ''' Records the last menu answered and appends its key to the history: "M" and 2 give "M-2".
    ''' This needs gNewTabNomClausesHisto to have been created by event 4.
    ''' </summary>
    Public Sub SetLastMenuIndex(ByVal pLastMenu As String, ByVal pLastIndex As Integer)
        gNewLastMenuRao = pLastMenu
        gNewLastIndexRao = pLastIndex
        gNewTabNomClausesHisto.Add(pLastMenu & "-" & pLastIndex.ToString)
    End Sub

    ''' <summary>
    ''' After a full run, deletes every menu whose fields are still in the document but whose key
    ''' never entered the history. Each entry such as "ABC-3-C1" is cut at its last dash to "ABC-3",
    ''' which the string overload of NewSupprimeMenuRao splits back into menu and index.
    ''' </summary>
    Public Sub ControleClausesEnTropApresRao()
        WriteTrace("ControleClausesEnTropApresRao")
        Try
            ' For Each walks the array that existed when the loop started. Deletions replace
            ' gTabInsertNomClause with a new array, so the loop keeps visiting the original
            ' entries.
            For Each lNomClauseEnTrop As String In gTabInsertNomClause
                If lNomClauseEnTrop <> "" Then
                    lNomClauseEnTrop = lNomClauseEnTrop.Substring(0, lNomClauseEnTrop.LastIndexOf("-"))
                    If gNewTabNomClausesHisto.Contains(lNomClauseEnTrop) = False Then
                        WriteTrace("Menu en trop après RAO : " & lNomClauseEnTrop)
                        NewSupprimeMenuRao(lNomClauseEnTrop)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteTrace("ERREUR ControleClausesEnTropApresRao")
            WriteTraceException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first table entry of a menu occurrence. Matching on "name-index-" keeps "M-1" from
    ''' matching "M-12-x". pPosition is written only on success, so when the menu is absent a
    ''' caller's variable keeps its previous value (0 for a fresh local).
    ''' </summary>
    Function IsMenuInTab(ByVal sNomMenu As String,
                      ByVal NumIdx As Integer,
                      Optional ByRef pPosition As Integer = -1) As Boolean
        Dim i As Integer

        For i = 0 To gTabInsertNomClause.Length - 1
            If gTabInsertNomClause(i).StartsWith(sNomMenu & "-" & NumIdx & "-") Then
                pPosition = i
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Appends one "menu-index-clause" entry at the end of the table. ReDim Preserve to the old
    ''' Length grows the array by exactly one slot.
    ''' </summary>
    Public Sub AddMenuInTab(ByVal pNomMenu As String,
                            ByVal pNumIdx As Integer,
                            ByVal pNomClause As String)

        gNbInsertClause += 1
        ReDim Preserve gTabInsertNomClause(gTabInsertNomClause.Length)
        gTabInsertNomClause(gTabInsertNomClause.Length - 1) = pNomMenu & "-" & pNumIdx & "-" & pNomClause

    End Sub

    ''' <summary>
    ''' Inserts a clause entry right after the last entry that belongs either to the preceding menu
    ''' or to this same menu, scanning from the end. With [A-0-x, B-0-y, C-0-z] and preceding menu
    ''' B-0, i stops at 1, the array grows to 4, C-0-z moves to slot 3 and the new entry takes slot
    ''' 2. If neither menu is found, the entry is appended.
    ''' </summary>
    Sub InsertMenuInTab(ByVal pNomMenu As String,
                     ByVal pNumIdx As Integer,
                     ByVal pNomClause As String,
                     ByVal pNomMenuPrecedent As String,
                     ByVal pNumIdxPrecedent As String)

        Dim i As Integer = 0
        Dim lClauseToCompare As String = pNomMenuPrecedent & "-" & pNumIdxPrecedent & "-"
        Dim lFoundMenuPrev As Boolean = False

        ' i keeps its value after Exit For and is the slot the new entry goes after.
        For i = gTabInsertNomClause.Length - 1 To 0 Step -1
            If gTabInsertNomClause(i).IndexOf(lClauseToCompare) = 0 _
                OrElse gTabInsertNomClause(i).IndexOf(pNomMenu & "-" & pNumIdx & "-") = 0 Then
                lFoundMenuPrev = True
                Exit For
            End If
        Next

        'Le Menu à inserer n'est pas encore dans le doc, on le met à la fin
        If lFoundMenuPrev = False Then
            AddMenuInTab(pNomMenu, pNumIdx, pNomClause)
            Exit Sub
        End If

        gNbInsertClause += 1
        ReDim Preserve gTabInsertNomClause(gTabInsertNomClause.Length)
        ' Shifts the Length-i-2 elements that followed position i one slot to the right. Source
        ' and destination overlap, which Array.Copy handles as if the source were copied to a
        ' temporary location first.
        Array.Copy(gTabInsertNomClause, i + 1, gTabInsertNomClause, i + 2, gTabInsertNomClause.Length - i - 2)
        gTabInsertNomClause(i + 1) = pNomMenu & "-" & pNumIdx & "-" & pNomClause
    End Sub

    ''' <summary>
    ''' Rebuilds the table without any entry of the given menu occurrence, keeping the order of the
    ''' rest. If every entry is removed, ReDim to -1 leaves an empty array. gNbInsertClause is reset
    ''' to the last index, which is -1 for an empty table.
    ''' </summary>
    Sub RemoveMenuInTab(ByVal sNomMenu As String,
                        ByVal NumIdx As Integer)
        Dim i As Integer
        Dim j As Integer

        Dim lArrTmp(gTabInsertNomClause.Length - 1) As String
        j = 0
        For i = 0 To gTabInsertNomClause.Length - 1
            If gTabInsertNomClause(i).StartsWith(sNomMenu & "-" & NumIdx & "-") = False Then
                lArrTmp(j) = gTabInsertNomClause(i)
                j = j + 1
            End If
        Next

        ReDim Preserve lArrTmp(j - 1)
        gTabInsertNomClause = lArrTmp
        gNbInsertClause = gTabInsertNomClause.Length - 1
    End Sub

    ''' <summary>
    ''' Removes only entries equal to the full name, where RemoveMenuInTab matches a prefix.
    ''' </summary>
    Sub RemoveAddinInTab(ByVal sNomAddin As String)
        Dim i As Integer
        Dim j As Integer

        Dim lArrTmp(gTabInsertNomClause.Length - 1) As String
        j = 0
        For i = 0 To gTabInsertNomClause.Length - 1
            If gTabInsertNomClause(i) <> sNomAddin Then
                lArrTmp(j) = gTabInsertNomClause(i)
                j = j + 1
            End If
        Next

        ReDim Preserve lArrTmp(j - 1)
        gTabInsertNomClause = lArrTmp
        gNbInsertClause = gTabInsertNomClause.Length - 1
    End Sub

    ''' <summary>
    ''' Drops every entry starting with "NAME-", plus the entries that follow a marker numbered
    ''' other than 0, up to the next "NAME-0..." entry. For INDEXE3 and [INDEXE3-1-, M-1-a,
    ''' INDEXE3-0-, N-0-b] the result is [N-0-b]: M-1-a lies inside the block opened by INDEXE3-1,
    ''' and the "-0" entry closes that block without being kept.
    ''' </summary>
    Sub RemoveIndexInTab(ByVal sNomIndex As String)
        Dim i As Integer
        Dim j As Integer

        Dim lArrTmp(gTabInsertNomClause.Length - 1) As String
        Dim lIsStartIdx As Boolean = False
        Dim lMotifSupprIdx As String = sNomIndex & "-"
        Dim lMotifSupprIdxDeb As String = sNomIndex & "-0"
        j = 0

        For i = 0 To gTabInsertNomClause.Length - 1
            If gTabInsertNomClause(i).StartsWith(lMotifSupprIdxDeb) Then
                lIsStartIdx = False
            ElseIf gTabInsertNomClause(i).StartsWith(lMotifSupprIdx) Then
                lIsStartIdx = True
            Else
                If lIsStartIdx = False Then
                    lArrTmp(j) = gTabInsertNomClause(i)
                    j = j + 1
                End If
            End If
        Next

        ReDim Preserve lArrTmp(j - 1)
        gTabInsertNomClause = lArrTmp
        gNbInsertClause = gTabInsertNomClause.Length - 1
    End Sub

    ''' <summary>
    ''' Drops the marker entries of one index number and the entries that follow them. The block
    ''' ends at another entry of the same index name with a different number, and that entry is
    ''' kept. For INDEXE3 number 2 and [INDEXE3-2-, M-2-a, INDEXE3-3-, N-3-b] the result is
    ''' [INDEXE3-3-, N-3-b].
    ''' </summary>
    Sub RemoveIndexInTabNumIdx(ByVal sNomIndex As String,
                               ByVal pNumIndex As Integer)
        Dim i As Integer
        Dim j As Integer

        Dim lArrTmp(gTabInsertNomClause.Length - 1) As String
        Dim lIsStartIdx As Boolean = False
        Dim lMotifSupprIdx As String = sNomIndex & "-" & pNumIndex & "-"
        Dim lMotifSupprIdxSuivant As String = sNomIndex & "-"
        j = 0

        For i = 0 To gTabInsertNomClause.Length - 1
            If gTabInsertNomClause(i).StartsWith(lMotifSupprIdx) Then
                lIsStartIdx = True
            ElseIf gTabInsertNomClause(i).StartsWith(lMotifSupprIdxSuivant) Then
                lIsStartIdx = False

                lArrTmp(j) = gTabInsertNomClause(i)
                j = j + 1
            Else
                If lIsStartIdx = False Then
                    lArrTmp(j) = gTabInsertNomClause(i)
                    j = j + 1
                End If
            End If
        Next

        ReDim Preserve lArrTmp(j - 1)
        gTabInsertNomClause = lArrTmp
        gNbInsertClause = gTabInsertNomClause.Length - 1
    End Sub


    ''' <summary>
    ''' Lists the add-in field names that occur more than once in the document. If both dialogs
    ''' leave gRetBeforeClose at 6, it removes one occurrence of each duplicate whose name ends in
    ''' "-.". Every error is swallowed, so a failure here does not stop event 4.
    ''' </summary>
    Public Sub ControleRepareClausesEnDouble()
        Dim lPos As Integer
        Dim lAddinRao As String

        Dim lArrFinal() As String = {}
        Dim lArrNbFinal() As Integer = {}


        WriteTrace("ControleRepareClausesEnDouble")

        Try

            ' gStrDocRtf caches the whole document as RTF. When the cache is empty, the document
            ' is copied through the clipboard: the user's clipboard RTF is saved first and put
            ' back afterwards. If reading the copy fails, the cache stays empty.
            If gStrDocRtf = "" Then

                MemoSwitchAff(True)
                Dim lClipRtfUser As String = GetClipRtf()
                ContentCopySecure(gActe0Doc)

                Try
                    gDataObjIn = ClipboardGetDataObjectSecure()
                    gStrDocRtf = gDataObjIn.GetData(DataFormats.Rtf, True)
                    gStrDocRtf = gStrDocRtf.Replace(vbCrLf, "")
                Catch ex As Exception
                    gStrDocRtf = ""
                End Try

                SetClipRtf(lClipRtfUser)
                MemoSwitchAff(False)

            End If

            Dim lArrAddinRaos As New ArrayList

            lPos = gStrDocRtf.IndexOf("ADDIN ")

            Dim lPosSuiv As Integer

            While lPos >= 0
                ' Each field reads "ADDIN name \\* MERGEFORMAT" in the RTF. The name starts 6
                ' characters in and stops one character before the switch, dropping the space. For
                ' "ADDIN M-2-C1 \\* MERGEFORMAT" at position 0 the switch is at 13, which gives
                ' Substring(6, 6) = "M-2-C1". Doubled backslashes are then undone.
                lPosSuiv = gStrDocRtf.IndexOf("\\* MERGEFORMAT", lPos)
                If lPosSuiv > lPos Then
                    lAddinRao = gStrDocRtf.Substring(lPos + 6, lPosSuiv - lPos - 7).Replace("\\", "\")
                    ' Names of 40 characters or more are ignored. lArrAddinRaos holds the names
                    ' seen so far. A second sighting puts the name in lArrFinal with a count of 2,
                    ' and each later sighting adds 1, so lArrNbFinal holds the total number of
                    ' occurrences.
                    If lAddinRao.Length < 40 Then
                        If lArrAddinRaos.Contains(lAddinRao) Then
                            Dim lPosTabDetail As Integer = Array.IndexOf(lArrFinal, lAddinRao)
                            If lPosTabDetail >= 0 Then
                                lArrNbFinal(lPosTabDetail) = lArrNbFinal(lPosTabDetail) + 1
                            Else
                                ReDim Preserve lArrFinal(lArrFinal.Length), _
                                          lArrNbFinal(lArrNbFinal.Length)
                                lArrFinal(lArrFinal.Length - 1) = lAddinRao
                                lArrNbFinal(lArrNbFinal.Length - 1) = 2
                            End If
                        Else
                            lArrAddinRaos.Add(lAddinRao)
                        End If
                    End If
                End If

                ' The search restarts one character after each match, so each "ADDIN " occurrence
                ' is visited once.
                lPos = gStrDocRtf.IndexOf("ADDIN ", lPos + 1)
            End While

            If lArrFinal.Length > 0 Then
                Dim lFen As New MsgClauseDouble
                lFen.ShowDialog()

                lFen.Dispose()
                If gRetBeforeClose = 6 Then
                    ' The cache is cleared because the document is about to change.
                    ' RemplirTableauDeClauses, which event 4 calls next, then copies the document
                    ' again.
                    gStrDocRtf = ""

                    Dim i1 As Integer
                    Dim lFen2 As New FenClauseDouble(lArrFinal, lArrNbFinal)
                    lFen2.ShowDialog()
                    lFen2.Dispose()

                    If gRetBeforeClose = 6 Then
                        For i1 = 0 To lArrFinal.Length - 1
                            ' Only duplicates ending in "-." are removed, one occurrence each.
                            ' "M-2-." is split into menu "M" and number "2" for the macro.
                            If lArrFinal(i1).EndsWith("-.") Then
                                Dim lNomMenu As String = lArrFinal(i1).Substring(0, lArrFinal(i1).IndexOf("-"))
                                Dim lNumMenu As String = lArrFinal(i1).Substring(lArrFinal(i1).IndexOf("-") + 1)
                                lNumMenu = lNumMenu.Substring(0, lNumMenu.IndexOf("-"))

                                gMonWord.Run("SupprimeClauseNameOcc", lArrFinal(i1), CInt(lNumMenu), 1)
                            End If
                        Next

                    End If

                End If

            End If

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds gTabInsertNomClause from the add-in fields in document order, keeping the first
    ''' occurrence of each name and only tracing duplicates. It reuses the gStrDocRtf cache when
    ''' filled; otherwise it copies the document through the clipboard and restores the user's
    ''' clipboard RTF. It sets gNbInsertClause to the entry count, while the Remove helpers set it
    ''' to the last index.
    ''' </summary>
    Sub RemplirTableauDeClauses()
        Dim lPos As Integer
        Dim lAddinRao As String

        If gStrDocRtf = "" Then

            Dim lClipCs As String = GetClipRtf()
            ContentCopySecure(gActe0Doc)

            Try
                gDataObjIn = ClipboardGetDataObjectSecure()
                gStrDocRtf = gDataObjIn.GetData(DataFormats.Rtf, True)
                gStrDocRtf = gStrDocRtf.Replace(vbCrLf, "")
            Catch ex As Exception
                gStrDocRtf = ""
            End Try

            SetClipRtf(lClipCs)

        End If

        Dim lArrAddinRaos As New ArrayList

        lPos = gStrDocRtf.IndexOf("ADDIN ")

        Dim lPosSuiv As Integer

        While lPos >= 0
            lPosSuiv = gStrDocRtf.IndexOf("\\* MERGEFORMAT", lPos)
            If lPosSuiv > lPos Then
                lAddinRao = gStrDocRtf.Substring(lPos + 6, lPosSuiv - lPos - 7).Replace("\\", "\")
                If lAddinRao.Length < 40 Then
                    If lArrAddinRaos.Contains(lAddinRao) Then
                        WriteTrace("ATTENTION ADDIN IN EN DOUBLE : " & lAddinRao)
                    Else
                        lArrAddinRaos.Add(lAddinRao)
                    End If
                End If
            End If

            lPos = gStrDocRtf.IndexOf("ADDIN ", lPos + 1)
        End While

        gNbInsertClause = lArrAddinRaos.Count
        gTabInsertNomClause = lArrAddinRaos.ToArray(GetType(String))

    End Sub


    ''' <summary>
    ''' Checks that the table entries of one menu occurrence match, in order, the clause list
    ''' ModCGetClauseInserer expects. i walks that list and becomes -1 when the list is empty or
    ''' fully used; after that, only entries "menu-index-." are tolerated. With expected [a, b],
    ''' M-1-a then M-1-b passes. M-1-b first, an extra M-1-c, or M-1-a alone each return False.
    ''' </summary>
    Function ControleClausesInDoc(ByVal pNomMenu As String, ByVal pIndex As Integer) As Boolean
        Dim i As Integer = 0

        Dim lTabClausesInsérées() As String = ModCGetClauseInserer()
        Dim lStrMenuNomClause As String = pNomMenu & "-" & pIndex & "-"

        If lTabClausesInsérées.Length = 0 Then
            i = -1
        End If

        For Each lNomClauseInDoc As String In gTabInsertNomClause
            If lNomClauseInDoc.IndexOf(lStrMenuNomClause) = 0 Then
                If i = -1 Then
                    If lNomClauseInDoc.IndexOf(lStrMenuNomClause & ".") <> 0 Then
                        WriteTrace("ControleClausesInDoc : clause en trop " & lNomClauseInDoc)
                        Return False
                    End If
                Else
                    If lNomClauseInDoc = lStrMenuNomClause & lTabClausesInsérées(i) Then
                        If i = lTabClausesInsérées.Length - 1 Then
                            i = -1
                        Else
                            i = i + 1
                        End If
                    Else
                        WriteTrace("ControleClausesInDoc : clause incorrecte " & lNomClauseInDoc)
                        Return False
                    End If
                End If
            End If
        Next

        If i >= 0 Then
            WriteTrace("ControleClausesInDoc : clause non trouvée " & lTabClausesInsérées(i))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Handles the event code currently held in gpxRao. The checks are separate If blocks that each
    ''' re-read the code, so when a branch changes the code, a later block matching the new code
    ''' runs in the same call.
    ''' </summary>
    Public Sub NewTraiteEvent()
        Dim lMenuName As String
        Dim i As Integer

        Dim lPosIdx As Integer

        ' Event 4 starts a session. It opens the buffer, resets the last-menu state, history and
        ' index tables, and rebuilds the clause table from the document. The duplicate repair runs
        ' first, and only when its marker file exists; both steps share the gStrDocRtf cache,
        ' which is emptied afterwards so later reads copy the document again.
        If ModC.gpxRao.VBCEvent.iGetEvtCode() = 4 Then
            gRaoInModif = 0

            gLastMenu = ""
            gLastIndexe = 0
            ActiverBuffer()
            OuvrirBuffer(1)
            gNewLastMenuRao = vbNullString
            gNewLastIndexRao = 0
            gNewTabNomClausesHisto = New ArrayList

            gNewRecupHasBeenMade = False

            NumIndexe = 0
            gTabNumIdx = Nothing
            gTabLibIdx = Nothing

            If File.Exists("C:\Pelvimex\Authentic\exe\ClausesEnDouble.txt") Then
                ControleRepareClausesEnDouble()
            End If

            RemplirTableauDeClauses()

            gCurentMenu = -1

            gStrDocRtf = ""

            VBCResetRao(gpxRao)
            VBPosToStartDoc()

            ModDP.CtrlM5()
            ModDV.CtrlM5()
            ModDiv.CtrlM5()
        End If

        If ModC.gpxRao.VBCEvent.iGetEvtCode() = 10 Then
            Dim lIcode As Integer = GetINDEXAFCode(gpxRao)
            NumIndexe = gpxRao.VBCIndex.VbIdxNum

            ' A marker missing from the table is inserted after choosing where it goes. A marker
            ' already present is only checked for order.
            If IsMenuInTab("INDEXE" & lIcode, NumIndexe, lPosIdx) = False Then

                Dim lArrIdxFin() As Integer = {}
                Dim lArrIdxFinPos() As Integer = {}

                WriteTrace("Reconstruction Index : " & lIcode.ToString & " - " & NumIndexe)


                ' With sub-type 1 and a number above 0, the existing numbers of this index are
                ' gathered with their table positions, and the first number greater than NumIndexe
                ' is found. With [1, 2, 4, 5] and NumIndexe 3, that is 4 in slot 2. Insertion then
                ' goes after the entry that precedes the INDEXE-4 marker, and the index menus from
                ' 4 onward are removed from the modification list.
                If NumIndexe > 0 And gpxRao.VBCIndex.VbMenuSTypeIdx = 1 Then
                    Dim lPosIndexFin As Integer
                    For lPosIndexFin = 0 To gTabInsertNomClause.Length - 1
                        Dim lIndexNomClause As String = gTabInsertNomClause(lPosIndexFin)
                        If lIndexNomClause.StartsWith("INDEXE" & lIcode & "-") Then

                            ReDim Preserve lArrIdxFin(lArrIdxFin.Length), _
                                                           lArrIdxFinPos(lArrIdxFinPos.Length)
                            lArrIdxFin(lArrIdxFin.Length - 1) = CInt(gTabInsertNomClause(lPosIndexFin).Split("-")(1))
                            lArrIdxFinPos(lArrIdxFinPos.Length - 1) = lPosIndexFin

                        End If

                    Next

                    For lPosIndexFin = 0 To lArrIdxFin.Length - 1
                        If lArrIdxFin(lPosIndexFin) > NumIndexe Then
                            Exit For
                        End If
                    Next

                    ' When no number is greater, lPosIndexFin ends equal to the array length and
                    ' fails this test. The test also excludes the first and last slots. All of
                    ' these cases fall back to inserting after the last menu answered.
                    If lPosIndexFin > 0 And lPosIndexFin < lArrIdxFin.Length - 1 Then

                        Dim lIndexPrec As String = gTabInsertNomClause(lArrIdxFinPos(lPosIndexFin) - 1)
                        Dim lNomMenuIndex As String = lIndexPrec.Split("-")(0)
                        Dim lNumMenuIndex As String = lIndexPrec.Split("-")(1)

                        NewPosAfterClauseName(gActe0Doc, lNomMenuIndex, CInt(lNumMenuIndex))
                        gNewLastMenuRao = lNomMenuIndex
                        gNewLastIndexRao = CInt(lNumMenuIndex)


                        ' The list names index menus as "INDEXA" plus a two-digit code, so code 3
                        ' gives "INDEXA03".
                        ListeRaoModif.SupprimerMenuIndexAPartirDe(gpxRao.VBCPartie.VbPartieSelectBon, "INDEXA" & Format(lIcode, "00"), lArrIdxFin(lPosIndexFin))

                    Else
                        NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                    End If
                Else
                    NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                End If
                VBInsertBalise("INDEXE" & lIcode, NumIndexe)
            Else
                ' The marker is already present. If the entry before it does not start with the
                ' last menu answered, the document order disagrees with the session.
                ' AfficherMessageIncoherenceMenu returns True, so recovery always runs: it finds
                ' the last menu answered, steps past its entries, rebuilds from the first entry
                ' after them and inserts the marker again.
                If lPosIdx >= 1 _
                AndAlso Not (gNewLastMenuRao Is Nothing) AndAlso gNewLastMenuRao <> "" _
                AndAlso lMenuName <> gNewLastMenuRao _
                AndAlso gTabInsertNomClause(lPosIdx - 1).StartsWith(gNewLastMenuRao) = False Then

                    WriteTrace("**** Control menu " & "INDEXE" & lIcode & "-" & NumIndexe & " Ko")

                    WriteTrace("Incohérence dans l'ordre des menus détectée ! ")
                    WriteTrace(lMenuName & " succède à " & gTabInsertNomClause(lPosIdx - 1) & " dans l'acte au lieu de " & gNewLastMenuRao & " d'après la RAO")

                    If AfficherMessageIncoherenceMenu() = True Then
                        gNewRecupHasBeenMade = True

                        Dim lPosEtat As Integer
                        IsMenuInTab(gNewLastMenuRao, gNewLastIndexRao, lPosEtat)
                        Dim lIndexPrec As String
                        Try
                            lIndexPrec = gTabInsertNomClause(lPosEtat)
                            ' Because And evaluates every operand, an entry without a numeric
                            ' second part makes Split or CDbl throw. The Catch traces the table
                            ' and falls back to its last entry. If the last menu is not in the
                            ' table, lPosEtat stays 0 and the walk starts at the first entry.
                            While lPosEtat < gTabInsertNomClause.Length - 1 _
                            And lIndexPrec.Split("-")(0) = gNewLastMenuRao _
                            And CDbl(lIndexPrec.Split("-")(1)) = gNewLastIndexRao
                                lPosEtat += 1
                                lIndexPrec = gTabInsertNomClause(lPosEtat)
                            End While
                        Catch ex As Exception

                            WriteTrace("ERREUR REPOSITIONNEMENT A LA RECONSTRUCTION :")
                            WriteTrace(ex.Message)
                            WriteTrace("----")
                            WriteTrace("gNewLastMenuRao:" & gNewLastMenuRao)
                            WriteTrace("gNewLastIndexRao:" & gNewLastIndexRao)
                            WriteTrace("----")
                            WriteTrace("lNewLastPosMenuRao:" & lPosEtat)
                            WriteTrace("----")
                            WriteTrace("gTabInsertNomClause:")
                            Dim lPosTrace As Integer
                            For lPosTrace = 0 To gTabInsertNomClause.Length - 1
                                WriteTrace(lPosTrace & ":" & gTabInsertNomClause(lPosTrace))
                            Next
                            WriteTrace("----")
                            WriteTrace("lNewLastPosMenuRao:" & lPosEtat)
                            WriteTrace("----")

                            lIndexPrec = gTabInsertNomClause(gTabInsertNomClause.Length - 1)
                        End Try

                        Dim lNomMenuDerniereClause As String = lIndexPrec.Split("-")(0)
                        Dim lNumMenuDerniereClause As String = lIndexPrec.Split("-")(1)

                        WriteTrace("Reconstruction à partir de : " & lIndexPrec)

                        ' Pending content of both buffers is written to the document before
                        ' VBRecupClauseName rebuilds from the chosen entry, and the buffer is
                        ' reopened with OuvrirBuffer(0).
                        gAglaeBuffer?.AglaeBufferToDoc(True, True, True)
                        If gBufferActif <> 0 And gBufferFlag = 1 Then
                            BufferToDoc()
                            OuvrirBuffer(0)
                        End If

                        VBRecupClauseName(lNomMenuDerniereClause, CInt(lNumMenuDerniereClause))
                        VBInsertBalise("INDEXE" & lIcode, NumIndexe)
                    End If
                Else
                    WriteTrace("Control index " & "INDEXE" & lIcode & "-" & NumIndexe & " Ok")
                End If

            End If

            ' Adds the index row to the interface and records the marker as the last menu, so the
            ' next insertion is placed after it.
            AjouterIndexNewInterface()

            SetLastMenuIndex("INDEXE" & lIcode, NumIndexe)

            MenuSuivant(gpxRao)
        End If


        ' Event 11 repeats the event 10 handling but does not call MenuSuivant at the end.
        If ModC.gpxRao.VBCEvent.iGetEvtCode() = 11 Then

            Dim lIcode As Integer = GetINDEXAFCode(gpxRao)
            NumIndexe = gpxRao.VBCIndex.VbIdxNum

            If IsMenuInTab("INDEXE" & lIcode, NumIndexe, lPosIdx) = False Then

                Dim lArrIdxFin() As Integer = {}
                Dim lArrIdxFinPos() As Integer = {}

                WriteTrace("Reconstruction Index Fin: " & lIcode.ToString & " - " & NumIndexe)


                If NumIndexe > 0 And gpxRao.VBCIndex.VbMenuSTypeIdx = 1 Then
                    Dim lPosIndexFin As Integer
                    For lPosIndexFin = 0 To gTabInsertNomClause.Length - 1
                        Dim lIndexNomClause As String = gTabInsertNomClause(lPosIndexFin)
                        If lIndexNomClause.StartsWith("INDEXE" & lIcode & "-") Then

                            ReDim Preserve lArrIdxFin(lArrIdxFin.Length), _
                                                           lArrIdxFinPos(lArrIdxFinPos.Length)
                            lArrIdxFin(lArrIdxFin.Length - 1) = CInt(gTabInsertNomClause(lPosIndexFin).Split("-")(1))
                            lArrIdxFinPos(lArrIdxFinPos.Length - 1) = lPosIndexFin

                        End If

                    Next

                    For lPosIndexFin = 0 To lArrIdxFin.Length - 1
                        If lArrIdxFin(lPosIndexFin) > NumIndexe Then
                            Exit For
                        End If
                    Next

                    If lPosIndexFin > 0 And lPosIndexFin < lArrIdxFin.Length - 1 Then

                        Dim lIndexPrec As String = gTabInsertNomClause(lArrIdxFinPos(lPosIndexFin) - 1)
                        Dim lNomMenuIndex As String = lIndexPrec.Split("-")(0)
                        Dim lNumMenuIndex As String = lIndexPrec.Split("-")(1)

                        NewPosAfterClauseName(gActe0Doc, lNomMenuIndex, CInt(lNumMenuIndex))
                        gNewLastMenuRao = lNomMenuIndex
                        gNewLastIndexRao = CInt(lNumMenuIndex)


                        ListeRaoModif.SupprimerMenuIndexAPartirDe(gpxRao.VBCPartie.VbPartieSelectBon, "INDEXA" & Format(lIcode, "00"), lArrIdxFin(lPosIndexFin))

                    Else
                        NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                    End If
                Else
                    NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                End If
                VBInsertBalise("INDEXE" & lIcode, NumIndexe)
            Else
                If lPosIdx >= 1 _
                AndAlso Not (gNewLastMenuRao Is Nothing) AndAlso gNewLastMenuRao <> "" _
                AndAlso lMenuName <> gNewLastMenuRao _
                AndAlso gTabInsertNomClause(lPosIdx - 1).StartsWith(gNewLastMenuRao) = False Then

                    WriteTrace("**** Control menu " & "INDEXE" & lIcode & "-" & NumIndexe & " Ko")

                    WriteTrace("Incohérence dans l'ordre des menus détectée ! (KBALISERIDXF) ")
                    WriteTrace(lMenuName & " succède à " & gTabInsertNomClause(lPosIdx - 1) & " dans l'acte au lieu de " & gNewLastMenuRao & " d'après la RAO")

                    If AfficherMessageIncoherenceMenu() = True Then
                        gNewRecupHasBeenMade = True

                        Dim lPosEtat As Integer
                        IsMenuInTab(gNewLastMenuRao, gNewLastIndexRao, lPosEtat)
                        Dim lIndexPrec As String
                        Try
                            lIndexPrec = gTabInsertNomClause(lPosEtat)
                            While lPosEtat < gTabInsertNomClause.Length - 1 _
                            And lIndexPrec.Split("-")(0) = gNewLastMenuRao _
                            And CDbl(lIndexPrec.Split("-")(1)) = gNewLastIndexRao
                                lPosEtat += 1
                                lIndexPrec = gTabInsertNomClause(lPosEtat)
                            End While
                        Catch ex As Exception

                            WriteTrace("ERREUR REPOSITIONNEMENT A LA RECONSTRUCTION :")
                            WriteTrace(ex.Message)
                            WriteTrace("----")
                            WriteTrace("gNewLastMenuRao:" & gNewLastMenuRao)
                            WriteTrace("gNewLastIndexRao:" & gNewLastIndexRao)
                            WriteTrace("----")
                            WriteTrace("lNewLastPosMenuRao:" & lPosEtat)
                            WriteTrace("----")
                            WriteTrace("gTabInsertNomClause:")
                            Dim lPosTrace As Integer
                            For lPosTrace = 0 To gTabInsertNomClause.Length - 1
                                WriteTrace(lPosTrace & ":" & gTabInsertNomClause(lPosTrace))
                            Next
                            WriteTrace("----")
                            WriteTrace("lNewLastPosMenuRao:" & lPosEtat)
                            WriteTrace("----")

                            lIndexPrec = gTabInsertNomClause(gTabInsertNomClause.Length - 1)
                        End Try

                        Dim lNomMenuDerniereClause As String = lIndexPrec.Split("-")(0)
                        Dim lNumMenuDerniereClause As String = lIndexPrec.Split("-")(1)

                        WriteTrace("Reconstruction à partir de : " & lIndexPrec)

                        gAglaeBuffer?.AglaeBufferToDoc(True, True, True)
                        If gBufferActif <> 0 And gBufferFlag = 1 Then
                            BufferToDoc()
                            OuvrirBuffer(0)
                        End If

                        VBRecupClauseName(lNomMenuDerniereClause, CInt(lNumMenuDerniereClause))
                        VBInsertBalise("INDEXE" & lIcode, NumIndexe)
                    End If
                Else
                    WriteTrace("Control index " & "INDEXE" & lIcode & "-" & NumIndexe & " Ok")
                End If
            End If

            AjouterIndexNewInterface()

            SetLastMenuIndex("INDEXE" & lIcode, NumIndexe)

        End If

        ' Event 9 removes what the current menu inserted. When gNewMenuSuivantRao is set, the flag
        ' is consumed instead and the current menu simply becomes the last menu answered. Index
        ' menus map to their marker name: "INDEXA03" becomes "INDEXE03" and then "INDEXE3",
        ' matching the "INDEXE" & code names used when markers are inserted. INDEXF menus remove
        ' nothing.
        If ModC.gpxRao.VBCEvent.iGetEvtCode() = 9 Then
            'suppression de lligne before add-in
            If gNewMenuSuivantRao = False Then
                Dim lAddin As String
                ModCGetMenuNomIdx(lMenuName, i)
                If lMenuName.StartsWith("INDEXA") Then
                    lAddin = lMenuName.Replace("INDEXA", "INDEXE").Replace("INDEXE0", "INDEXE")
                    If IsMenuInTab(lAddin, i) Then
                        NewSupprimeIndexRao(lAddin)
                    End If
                ElseIf lMenuName.StartsWith("INDEXF") Then
                Else
                    If IsMenuInTab(lMenuName, i) Then
                        NewSupprimeMenuRao(lMenuName, i)
                    End If
                    ' For an index above 0, the same menu's entries under index 0 are removed as
                    ' well.
                    If 0 < i Then
                        If IsMenuInTab(lMenuName, 0) Then
                            NewSupprimeMenuRao(lMenuName, 0)
                        End If
                    End If
                End If
            Else
                gNewMenuSuivantRao = False
                ModCGetMenuNomIdx(lMenuName, i)

                gNewLastMenuRao = lMenuName
                gNewLastIndexRao = i
            End If

            MenuSuivant(gpxRao)
        End If

        ' Event 1 handles an answer. When ValidReponse returns 1, the answer changes a menu
        ' already answered. The last menu is set to the table entry before it, the old block is
        ' deleted, the new clauses are inserted there, and every later menu is dropped from the
        ' modification list. Otherwise the clauses are inserted or checked against the document.
        If ModC.gpxRao.VBCEvent.iGetEvtCode() = 1 Then
            ModCGetMenuNomIdx(lMenuName, i)

            If ValidReponse(gpxRao) = 1 Then
                WriteTrace("Modification réponse : " & lMenuName)

                If IsMenuInTab(lMenuName, i, lPosIdx) Then
                    If lPosIdx > 0 Then

                        Dim lIndexPrec As String = gTabInsertNomClause(lPosIdx - 1)
                        Dim lNomMenuIndex As String = lIndexPrec.Split("-")(0)
                        Dim lNumMenuIndex As String = lIndexPrec.Split("-")(1)
                        SetLastMenuIndex(lNomMenuIndex, CInt(lNumMenuIndex))

                    End If
                End If


                ModCGetMenuNomIdx(gPosMenuName, gPosNumIdx)
                NewSupprimeMenuRao(gPosMenuName, gPosNumIdx)
                If gNewUserWindowActive Then
                    NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                End If
                GetClauseInserer(gpxRao)
                VBInsertAllClause()
                VBResetCheck()
                ListeRaoModif.SupprimerMenuAPartirDe(gPosMenuName, gPosNumIdx)

                AjouterMenuNewInterface()

            Else
                Dim lMenuNumero As Integer = 0
                gPosMenuName = lMenuName
                gPosNumIdx = i

                ' Full rebuild, triggered by a marker file or by gNewReconstrMajJuridique. The
                ' file is deleted and the flag cleared, so it happens once. Document content is
                ' wiped and the table emptied, with gNbInsertClause at -1, before inserting from
                ' this menu.
                If System.IO.File.Exists("C:\Pelvimex\Authentic\exe\reconstr.txt") _
                    Or gNewReconstrMajJuridique = True Then
                    File.Delete("C:\Pelvimex\Authentic\exe\reconstr.txt")
                    gNewRecupHasBeenMade = True

                    gNewReconstrMajJuridique = False

                    WriteTrace("Reconstruction à partir du début : " & lMenuName)
                    VBRecupClauseName(lMenuName, i)
                    gActe0Doc.Content.Delete()
                    gTabInsertNomClause = {}
                    gNbInsertClause = -1
                    GetClauseInserer(gpxRao)
                    VBInsertAllClause()

                Else

                    If IsMenuInTab(lMenuName, i, lPosIdx) = False Then
                        WriteTrace("Insertion Menu : " & lMenuName)
                        ' Positioning after the last menu is attempted only when gRaoAglaeProvider
                        ' is not activated, the buffer is not both active and flagged, and a last
                        ' menu exists. In every other case the clauses are inserted at the current
                        ' position. If the attempted positioning fails, nothing is inserted and an
                        ' error is traced.
                        If Not (gRaoAglaeProvider.Activated = False _
                          AndAlso Not (gBufferActif <> 0 And gBufferFlag = 1) _
                          AndAlso Not (gNewLastMenuRao Is Nothing)) _
                          OrElse NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao) Then

                            GetClauseInserer(gpxRao)
                            VBInsertAllClause()
                        Else
                            WriteTrace("ERREUR Reconstruction Menu : repositionnement impossible")
                        End If


                    Else

                        ' The menu is already present, so its entries are compared with the
                        ' expected clause list. On a mismatch the block is deleted and, except for
                        ' BCL_ menus, rebuilt. A matching block sets lMenuNumero to 1, which skips
                        ' the LST_CAR and BCL_ expansions below.
                        If ControleClausesInDoc(lMenuName, i) = False Then
                            WriteTrace("Reconstruction de clauses incorrectes : " & lMenuName)

                            NewSupprimeMenuRao(lMenuName, i)

                            If lMenuName.StartsWith("BCL_") = False Then ' pour les menu BCL on ne reconstruit pas 
                                If gNewUserWindowActive Then
                                    NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                                End If
                                GetClauseInserer(gpxRao)
                                VBInsertAllClause()
                            End If


                        Else
                            lMenuNumero = 1
                        End If

                        ' The order checks run only while no recovery has been made. With no last
                        ' menu yet, the menu must be first in the table; otherwise the entry
                        ' before it must belong to the last menu answered. A mismatch triggers a
                        ' rebuild: from the start in the first case, from the entry after the last
                        ' menu in the second.
                        If gNewRecupHasBeenMade = False Then

                            If gNewLastMenuRao Is Nothing AndAlso lPosIdx >= 1 Then
                                WriteTrace("Incohérence dans l'ordre des menus détectée ! (First Menu) ")
                                WriteTrace(lMenuName & " n'est pas le premier menu dans l'acte")

                                If AfficherMessageIncoherenceMenu() = True Then
                                    gNewRecupHasBeenMade = True

                                    WriteTrace("Reconstruction à partir du début : " & lMenuName)
                                    VBRecupClauseName(lMenuName, i)
                                    gActe0Doc.Content.Delete()
                                    gTabInsertNomClause = {}
                                    gNbInsertClause = -1
                                    GetClauseInserer(gpxRao)
                                    VBInsertAllClause()
                                End If

                            ElseIf lPosIdx >= 1 _
                            AndAlso Not (gNewLastMenuRao Is Nothing) AndAlso gNewLastMenuRao <> "" _
                            AndAlso lMenuName <> gNewLastMenuRao _
                            AndAlso gTabInsertNomClause(lPosIdx - 1).StartsWith(gNewLastMenuRao) = False Then

                                WriteTrace("Incohérence dans l'ordre des menus détectée ! (Last Menu)")
                                WriteTrace(lMenuName & " succède à " & gTabInsertNomClause(lPosIdx - 1) & " dans l'acte au lieu de " & gNewLastMenuRao & " d'après la RAO")

                                If AfficherMessageIncoherenceMenu() = True Then
                                    gNewRecupHasBeenMade = True


                                    Dim lPosEtat As Integer
                                    IsMenuInTab(gNewLastMenuRao, gNewLastIndexRao, lPosEtat)
                                    Dim lIndexPrec As String
                                    Try
                                        lIndexPrec = gTabInsertNomClause(lPosEtat)
                                        While lPosEtat < gTabInsertNomClause.Length - 1 _
                                        And lIndexPrec.Split("-")(0) = gNewLastMenuRao _
                                        And CDbl(lIndexPrec.Split("-")(1)) = gNewLastIndexRao
                                            lPosEtat += 1
                                            lIndexPrec = gTabInsertNomClause(lPosEtat)
                                        End While
                                    Catch ex As Exception

                                        WriteTrace("ERREUR REPOSITIONNEMENT A LA RECONSTRUCTION :")
                                        WriteTrace(ex.Message)
                                        WriteTrace("----")
                                        WriteTrace("gNewLastMenuRao:" & gNewLastMenuRao)
                                        WriteTrace("gNewLastIndexRao:" & gNewLastIndexRao)
                                        WriteTrace("----")
                                        WriteTrace("lNewLastPosMenuRao:" & lPosEtat)
                                        WriteTrace("----")
                                        WriteTrace("gTabInsertNomClause:")
                                        Dim lPosTrace As Integer
                                        For lPosTrace = 0 To gTabInsertNomClause.Length - 1
                                            WriteTrace(lPosTrace & ":" & gTabInsertNomClause(lPosTrace))
                                        Next
                                        WriteTrace("----")
                                        WriteTrace("lNewLastPosMenuRao:" & lPosEtat)
                                        WriteTrace("----")

                                        lIndexPrec = gTabInsertNomClause(gTabInsertNomClause.Length - 1)
                                    End Try

                                    Dim lNomMenuDerniereClause As String = lIndexPrec.Split("-")(0)
                                    Dim lNumMenuDerniereClause As String = lIndexPrec.Split("-")(1)

                                    WriteTrace("Reconstruction à partir de : " & lIndexPrec)

                                    gAglaeBuffer?.AglaeBufferToDoc(True, True, True)
                                    If gBufferActif <> 0 And gBufferFlag = 1 Then
                                        BufferToDoc()
                                        OuvrirBuffer(0)
                                    End If

                                    VBRecupClauseName(lNomMenuDerniereClause, CInt(lNumMenuDerniereClause))
                                    GetClauseInserer(gpxRao)
                                    VBInsertAllClause()
                                End If

                            Else
                                WriteTrace("Control menu " & lMenuName & "-" & i & " Ok")
                            End If
                        End If
                    End If 'End If IsMenuInTab(lMenuName, i, lPosIdx) = False Then


                    ' LST_CAR menus insert one clause per item. For each clause name from the
                    ' native side, a count variable is read and capped at 302. For each item whose
                    ' own variable is not "0", the clause name plus n is inserted, with n counting
                    ' from 1. A menu index of 0 is read as variable index 1.
                    If lMenuNumero = 0 AndAlso lMenuName.StartsWith("LST_CAR") Then

                        GetClauseInserer(gpxRao)
                        ' After GetClauseInserer, the menu name and index come from the clause
                        ' record and replace the values read at the start of the event.
                        lMenuName = Marshal.PtrToStringAnsi(gpxRao.VBCClause.VbClauseNomMenu)
                        Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseNomMenu)
                        i = gpxRao.VBCClause.vbClauseIndex

                        Dim lMenuNomClauseNb As Integer = gpxRao.VBCClause.VbClauseNb - 1


                        If lMenuNomClauseNb >= 0 Then
                            Dim lMenuNomClauseNo As Integer = 0
                            Dim lMenuNomClauseVar As IntPtr

                            Dim lMenuNomClause As String
                            Dim lMenuNomClauseIdx As String
                            Dim lNbValAff As Integer
                            Dim i2 As Integer

                            For i1 As Integer = 0 To lMenuNomClauseNb
                                ' VbClauseTab is an array of native string pointers. The byte
                                ' offset grows by IntPtr.Size per clause, each string is freed
                                ' once copied, and the array itself is freed after the loop.
                                lMenuNomClauseVar = Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, lMenuNomClauseNo)
                                lMenuNomClause = Marshal.PtrToStringAnsi(lMenuNomClauseVar)
                                Marshal.FreeCoTaskMem(lMenuNomClauseVar)
                                lMenuNomClauseIdx = lMenuName & "-" & i & "-" & lMenuNomClause
                                lMenuNomClauseNo = lMenuNomClauseNo + IntPtr.Size


                                Dim lTabLibVar(0) As String
                                Dim lTabVar(0) As String
                                Dim lTabNbVar(0) As String
                                Dim lTabTypVar(0) As String
                                Dim lNumIdx As String

                                If i = 0 Then
                                    lNumIdx = "1"
                                Else
                                    lNumIdx = i
                                End If


                                lTabLibVar(0) = ":1B_500." & lNumIdx
                                VBGetTabVarFromC(lTabLibVar, lTabVar, lTabNbVar, lTabTypVar, 1, 0)


                                Try
                                    ' A non-numeric count makes CInt throw. The Catch traces the
                                    ' error and skips the remaining items of that clause only.
                                    lNbValAff = Math.Min(CInt(lTabNbVar(0)), 302)

                                    For i2 = 0 To lNbValAff - 1
                                        lTabLibVar(0) = ":1B_608_" & (i2 + 1) & "." & lNumIdx
                                        VBGetTabVarFromC(lTabLibVar, lTabVar, lTabNbVar, lTabTypVar, 1, 0)
                                        If lTabNbVar(0) <> "0" Then
                                            If gBufferActif = 0 Or gBufferFlag = 0 Then
                                                ' Each item records this menu as last
                                                ' (SetLastMenuIndex below). Without an active and
                                                ' flagged buffer, every item is therefore positioned
                                                ' after the block just grown.
                                                NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                                            End If
                                            Dim lNomClauseAInserer As String = lMenuNomClauseIdx & (i2 + 1)
                                            Dim lNomClauseSuivante As String = lMenuNomClause & (i2 + 1)
                                            Dim lPosPourInsert As Integer = RechercheMenuTabMemNomClause(lMenuName, i, lNomClauseSuivante)
                                            NewRtfClause(lPosPourInsert, lMenuName, i, lNomClauseAInserer, lNomClauseSuivante, "")
                                            SetLastMenuIndex(lMenuName, i)
                                        End If
                                    Next
                                Catch ex As Exception
                                    WriteTrace("1. Impossible de récupérer le nombre de lots sur ce type de bien.")
                                End Try
                            Next
                        End If
                        Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseTab)

                    End If 'fin cas particulier LST_CAR

                    ' BCL_ menus work the same way with three differences. The count comes from a
                    ' variable named after the menu label and is capped at 999. Every item is
                    ' inserted without a per-item test. The item number is passed to NewRtfClause
                    ' when the clause name ends in "@".
                    If lMenuNumero = 0 AndAlso lMenuName.StartsWith("BCL_") Then

                        GetClauseInserer(gpxRao)
                        lMenuName = Marshal.PtrToStringAnsi(gpxRao.VBCClause.VbClauseNomMenu)
                        Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseNomMenu)
                        i = gpxRao.VBCClause.vbClauseIndex

                        Dim lMenuNomClauseNb As Integer = gpxRao.VBCClause.VbClauseNb - 1


                        If lMenuNomClauseNb >= 0 Then
                            Dim lMenuNomClauseNo As Integer = 0
                            Dim lMenuNomClauseVar As IntPtr

                            Dim lMenuNomClause As String
                            Dim lMenuNomClauseIdx As String
                            Dim lNbValAff As Integer
                            Dim i2 As Integer

                            For i1 As Integer = 0 To lMenuNomClauseNb
                                lMenuNomClauseVar = Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, lMenuNomClauseNo)
                                lMenuNomClause = Marshal.PtrToStringAnsi(lMenuNomClauseVar)
                                Marshal.FreeCoTaskMem(lMenuNomClauseVar)
                                lMenuNomClauseIdx = lMenuName & "-" & i & "-" & lMenuNomClause
                                lMenuNomClauseNo = lMenuNomClauseNo + IntPtr.Size


                                Dim lTabLibVar(0) As String
                                Dim lTabVar(0) As String
                                Dim lTabNbVar(0) As String
                                Dim lTabTypVar(0) As String
                                Dim lNumIdx As String

                                If i = 0 Then
                                    lNumIdx = "1"
                                Else
                                    lNumIdx = i
                                End If

                                Dim lPMenu As String
                                GetMenuLibVB(gpxRao)
                                lPMenu = Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuLib)
                                Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuLib)

                                lTabLibVar(0) = ":" & lPMenu & "." & lNumIdx
                                VBGetTabVarFromC(lTabLibVar, lTabVar, lTabNbVar, lTabTypVar, 1, 0)


                                Try
                                    lNbValAff = Math.Min(CInt(lTabNbVar(0)), 999)

                                    For i2 = 0 To lNbValAff - 1

                                        If gBufferActif = 0 Or gBufferFlag = 0 Then
                                            NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                                        End If

                                        Dim lNomClauseAInserer As String = lMenuNomClauseIdx & (i2 + 1)
                                        Dim lNomClauseSuivante As String = lMenuNomClause & (i2 + 1)
                                        Dim lPosPourInsert As Integer = RechercheMenuTabMemNomClause(lMenuName, i, lNomClauseSuivante)
                                        If lMenuNomClause.EndsWith("@") Then
                                            NewRtfClause(lPosPourInsert, lMenuName, i, lNomClauseAInserer, lNomClauseSuivante, CStr(i2 + 1))
                                        Else
                                            NewRtfClause(lPosPourInsert, lMenuName, i, lNomClauseAInserer, lNomClauseSuivante, "")
                                        End If
                                        SetLastMenuIndex(lMenuName, i)
                                    Next
                                Catch ex As Exception
                                    WriteTrace("2. Impossible de récupérer le nombre de lots sur ce type de bien.")
                                End Try
                            Next
                        End If
                        Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseTab)
                    End If 'fin cas particulier BCL_ 

                End If 'Fin cas insertion menu sans reconstruction

                AjouterMenuNewInterface()

                ' For an index above 0, any block of the same menu under index 0 is removed after
                ' the new clauses are in place.
                If i > 0 Then
                    If IsMenuInTab(lMenuName, 0) Then
                        NewSupprimeMenuRao(lMenuName, 0)
                    End If
                End If
            End If ' Fin test modification réponse

            ' Choices and index data are exported, and the menu becomes the last answered before
            ' moving on, so the next insertion is placed after it.
            VBCExportDtChoix(gpxGlo, gpxRao)
            VBCExportDtIndexa(gpxGlo, gpxRao)

            SetLastMenuIndex(lMenuName, i)
            MenuSuivant(gpxRao)
        End If

        ' Event 8 repeats the index marker handling with the NumIndexe already set, without
        ' reading it again. Afterwards, a number above 0 is written back to the native index
        ' record. AjoutIndex gets 1 only when no index table exists yet and the menu type is not
        ' 6. A number of 0 resets the index and moves to the next menu.
        If ModC.gpxRao.VBCEvent.iGetEvtCode() = 8 Then
            Dim lIcode As Integer

            lIcode = GetINDEXAFCode(gpxRao)

            If IsMenuInTab("INDEXE" & lIcode, NumIndexe, lPosIdx) = False Then

                Dim lArrIdxFin() As Integer = {}
                Dim lArrIdxFinPos() As Integer = {}

                WriteTrace("Reconstruction Traite Index : " & lIcode.ToString & " - " & NumIndexe)


                If NumIndexe > 0 And gpxRao.VBCIndex.VbMenuSTypeIdx = 1 Then
                    Dim lPosIndexFin As Integer
                    For lPosIndexFin = 0 To gTabInsertNomClause.Length - 1
                        Dim lIndexNomClause As String = gTabInsertNomClause(lPosIndexFin)
                        If lIndexNomClause.StartsWith("INDEXE" & lIcode & "-") Then

                            ReDim Preserve lArrIdxFin(lArrIdxFin.Length), _
                                                           lArrIdxFinPos(lArrIdxFinPos.Length)
                            lArrIdxFin(lArrIdxFin.Length - 1) = CInt(gTabInsertNomClause(lPosIndexFin).Split("-")(1))
                            lArrIdxFinPos(lArrIdxFinPos.Length - 1) = lPosIndexFin

                        End If

                    Next

                    For lPosIndexFin = 0 To lArrIdxFin.Length - 1
                        If lArrIdxFin(lPosIndexFin) > NumIndexe Then
                            Exit For
                        End If
                    Next

                    If lPosIndexFin > 0 And lPosIndexFin < lArrIdxFin.Length - 1 Then

                        Dim lIndexPrec As String = gTabInsertNomClause(lArrIdxFinPos(lPosIndexFin) - 1)
                        Dim lNomMenuIndex As String = lIndexPrec.Split("-")(0)
                        Dim lNumMenuIndex As String = lIndexPrec.Split("-")(1)

                        NewPosAfterClauseName(gActe0Doc, lNomMenuIndex, CInt(lNumMenuIndex))
                        gNewLastMenuRao = lNomMenuIndex
                        gNewLastIndexRao = CInt(lNumMenuIndex)


                        ListeRaoModif.SupprimerMenuIndexAPartirDe(gpxRao.VBCPartie.VbPartieSelectBon, "INDEXA" & Format(lIcode, "00"), lArrIdxFin(lPosIndexFin))

                    Else
                        NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                    End If
                Else
                    NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                End If
                VBInsertBalise("INDEXE" & lIcode, NumIndexe)
            Else

                If lPosIdx >= 1 _
                AndAlso Not (gNewLastMenuRao Is Nothing) AndAlso gNewLastMenuRao <> "" _
                AndAlso lMenuName <> gNewLastMenuRao _
                AndAlso gTabInsertNomClause(lPosIdx - 1).StartsWith(gNewLastMenuRao) = False Then

                    WriteTrace("**** Control menu " & "INDEXE" & lIcode & "-" & NumIndexe & " Ko")

                    WriteTrace("Incohérence dans l'ordre des menus détectée ! ")
                    WriteTrace(lMenuName & " succède à " & gTabInsertNomClause(lPosIdx - 1) & " dans l'acte au lieu de " & gNewLastMenuRao & " d'après la RAO")

                    If AfficherMessageIncoherenceMenu() = True Then
                        gNewRecupHasBeenMade = True

                        Dim lPosEtat As Integer
                        IsMenuInTab(gNewLastMenuRao, gNewLastIndexRao, lPosEtat)
                        Dim lIndexPrec As String
                        Try
                            lIndexPrec = gTabInsertNomClause(lPosEtat)
                            While lPosEtat < gTabInsertNomClause.Length - 1 _
                             And lIndexPrec.Split("-")(0) = gNewLastMenuRao _
                             And CDbl(lIndexPrec.Split("-")(1)) = gNewLastIndexRao
                                lPosEtat += 1
                                lIndexPrec = gTabInsertNomClause(lPosEtat)
                            End While
                        Catch ex As Exception

                            WriteTrace("ERREUR REPOSITIONNEMENT A LA RECONSTRUCTION :")
                            WriteTrace(ex.Message)
                            WriteTrace("----")
                            WriteTrace("gNewLastMenuRao:" & gNewLastMenuRao)
                            WriteTrace("gNewLastIndexRao:" & gNewLastIndexRao)
                            WriteTrace("----")
                            WriteTrace("lNewLastPosMenuRao:" & lPosEtat)
                            WriteTrace("----")
                            WriteTrace("gTabInsertNomClause:")
                            Dim lPosTrace As Integer
                            For lPosTrace = 0 To gTabInsertNomClause.Length - 1
                                WriteTrace(lPosTrace & ":" & gTabInsertNomClause(lPosTrace))
                            Next
                            WriteTrace("----")
                            WriteTrace("lNewLastPosMenuRao:" & lPosEtat)
                            WriteTrace("----")

                            lIndexPrec = gTabInsertNomClause(gTabInsertNomClause.Length - 1)

                        End Try

                        Dim lNomMenuDerniereClause As String = lIndexPrec.Split("-")(0)
                        Dim lNumMenuDerniereClause As String = lIndexPrec.Split("-")(1)

                        WriteTrace("Reconstruction à partir de : " & lIndexPrec)

                        gAglaeBuffer?.AglaeBufferToDoc(True, True, True)
                        If gBufferActif <> 0 And gBufferFlag = 1 Then
                            BufferToDoc()
                            OuvrirBuffer(0)
                        End If


                        VBRecupClauseName(lNomMenuDerniereClause, CInt(lNumMenuDerniereClause))


                        VBInsertBalise("INDEXE" & lIcode, NumIndexe)

                    End If
                Else
                    WriteTrace("Control index " & "INDEXE" & lIcode & "-" & NumIndexe & " Ok")
                End If
            End If 'End If IsMenuInTab("INDEXE" & lIcode, NumIndexe, lPosIdx) = False Then

            If NumIndexe > 0 Then
                gpxRao.VBCIndex.VbIdxNum = NumIndexe
                gpxRao.VBCIndex.VbIdxId = gIdIndexe

                If gTabNumIdx Is Nothing And gpxRao.VBCIndex.VbMenuTypeIdx <> 6 Then
                    AjoutIndex(gpxRao, 1)
                Else
                    AjoutIndex(gpxRao, 0)
                End If

            Else

                gpxRao.VBCIndex.VbIcode = lIcode
                ResetIndex(gpxRao)

                MenuSuivant(gpxRao)
            End If

            AjouterIndexNewInterface()

            SetLastMenuIndex("INDEXE" & lIcode, NumIndexe)

        End If

        If ModC.gpxRao.VBCEvent.iGetEvtCode() = 3 Then
            MenuSuivant(gpxRao)
        End If

        ' Event 2 goes back one menu and sets the last-menu state to the table entry just before
        ' that menu, so the next insertion lands ahead of its block. If the menu is not in the
        ' table, lPosEtat stays 0 and only an error is traced.
        If ModC.gpxRao.VBCEvent.iGetEvtCode() = 2 Then
            MenuPrecedent(gpxRao)
            gRecupAsBeenMade = 0
            ModCGetMenuNomIdx(lMenuName, i)
            Dim lPosEtat As Integer
            IsMenuInTab(lMenuName, i, lPosEtat)
            If lPosEtat >= 1 And lPosEtat <= gTabInsertNomClause.Length Then
                Dim lIndexPrec As String = gTabInsertNomClause(lPosEtat - 1)
                Dim lNomMenuIndex As String = lIndexPrec.Split("-")(0)
                Dim lNumMenuIndex As String = lIndexPrec.Split("-")(1)
                gNewLastMenuRao = lNomMenuIndex
                gNewLastIndexRao = CInt(lNumMenuIndex)
            Else
                WriteTrace("Erreur repositionnement sur précédent : " & lMenuName & "-" & i.ToString)
            End If
        End If

        ' Event 9999 exports choices, index data, the clause table and the flags, then saves the
        ' document. A failed save is traced and does not stop the call.
        If gpxRao.VBCEvent.iGetEvtCode = 9999 Then
            VBCExportDtChoix(gpxGlo, gpxRao)
            VBCExportDtIndexa(gpxGlo, gpxRao)

            ExportInsertClause()
            ExportFlagRao()

            Try
                gActe0Doc.Save()
            Catch ex As Exception
                WriteTrace(" Echec gActe0Doc.Save()")
                WriteTraceException(ex)
            End Try

        End If

        ' Events 5 and 6 close a run. Buffers are flushed into the document, a recalculation
        ' pending in gReCalculFisc is run once through the hidden window, and the progress display
        ' is hidden. On the first pass (gRaoInModif 0), event 5 removes menus never visited, and a
        ' VbLastRep of -1 forces event 5.
        If gpxRao.VBCEvent.iGetEvtCode() = 5 Or _
           gpxRao.VBCEvent.iGetEvtCode() = 6 Then

            gAglaeBuffer?.AglaeBufferToDoc(True, True, True)
            gwNewRao.OngletRaoModif1.PbRestRao.Visible = False
            If gBufferActif Then
                BufferToDoc()
                DesactiverBuffer()
            End If

            If gReCalculFisc = 1 Then
                gReCalculFisc = 0
                Try
                    NewActiveHiddenWindow()
                    gMonWord.Run("RecalculWithHide", 1)

                Catch ex As Exception
                End Try
            End If

            gRaoTermo.HideMe()
            Windows.Forms.Cursor.Current = Cursors.Default

            If gRaoInModif = 0 Then
                If gpxRao.VBCEvent.iGetEvtCode() = 5 Then
                    ControleClausesEnTropApresRao()
                End If
                If gpxRao.VBCWhatToAff.VbLastRep = -1 Then
                    gpxRao.VBCEvent.iSetEvtCode(5)
                End If
            End If

            ' Set after the first pass, so the cleanup and the forced event 5 apply once, until
            ' event 4 sets it back to 0.
            gRaoInModif = 1

            TesterDtChoix(gpxRao)

            DansMenuIndexe = False
            gpxRao.VBCIndex.VbIdxNum = 0

            ' The loop ends only once the event code becomes 7, 9, 20 or 9999. Each pass with code
            ' 5 resets the checks, sets the last menu to empty (which adds "-0" to the history),
            ' runs the post-run macro and calls FinRao.
            Do
                If gpxRao.VBCEvent.iGetEvtCode() = 5 Then
                    gRedactionEnCours = False
                    VBResetCheck()
                    SetLastMenuIndex("", 0)
                    Try
                        gMonWord.Run("RAOTraitementPostRao")
                    Catch ex As Exception
                        WriteTrace(" Echec RAOTraitementPostRao")
                    End Try

                    gwNewRao.OngletRaoModif1.FinRao()

                End If
            Loop Until gpxRao.VBCEvent.iGetEvtCode() = 7 _
                    Or gpxRao.VBCEvent.iGetEvtCode() = 9 Or _
                    gpxRao.VBCEvent.iGetEvtCode() = 20 Or gpxRao.VBCEvent.iGetEvtCode = 9999

        End If

        ' Event 7 updates the current part and menu on the native side, then runs the
        ' save-and-reopen macro with the main document active.
        If gpxRao.VBCEvent.iGetEvtCode = 7 Then

            ModifPartieCour(gpxRao)
            ModifMenuCour(gpxRao)

            gActe0Doc.Activate()
            gMonWord.Run("RaoSaveAndOpen")

            gRecupAsBeenMade = 0 ' pour lancer le rafraichissement de la fenetre des menus
        End If

        ' Also reached when the loop above ends on code 9999.
        If gpxRao.VBCEvent.iGetEvtCode = 9999 Then

            VBCExportDtChoix(gpxGlo, gpxRao)
            VBCExportDtIndexa(gpxGlo, gpxRao)

            ExportInsertClause()

            ExportFlagRao()

            Try
                gActe0Doc.Save()
            Catch ex As Exception
                WriteTrace(" Echec gActe0Doc.Save()")
                WriteTraceException(ex)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Maps a native task code either to a new event code for NewTraiteEvent or to a screen action.
    ''' Task 9 clears the code; 12 and 13 become 10 and 11; 10 becomes 6; 3 records the current menu
    ''' and sets 9; 4 shows a message and sets 3. Tasks 6, 7, 8 and 11 only display and leave the
    ''' code unchanged.
    ''' </summary>
    Public Sub NewTraiteTache(ByRef axWhatToDo As Integer)
        Dim lNomMenu As String
        Dim lNumIdx As Integer

        Select Case axWhatToDo
            Case 9
                gpxRao.VBCEvent.iSetEvtCode(0)
            Case 1
                gRaoTermo.HideMe()

                IsTheLastMenu(gpxRao)

                ' At the last menu, the recovery flag is cleared and the buffer reopened with
                ' OuvrirBuffer(0). When gTesterAllRao is set, reaching the last menu ends the run
                ' with event 5 instead of showing the menu.
                If gpxRao.VBCWhatToAff.VbIsTheLastMenu = 1 Then

                    gNewRecupHasBeenMade = False

                    ActiverBuffer()
                    OuvrirBuffer(0)
                End If

                If gTesterAllRao = 1 And gpxRao.VBCWhatToAff.VbIsTheLastMenu = 1 Then
                    gTesterAllRao = 0
                    gpxRao.VBCEvent.iSetEvtCode(5)
                    gDoControl = 0
                Else
                    gwNewRao.OngletRaoModif1.AfficherMenu(False)
                End If

            Case 2

                ' A forced modification on exactly this menu and index shows the menu for editing
                ' and returns without setting event 1.
                If gNewForceModifierMenu = 1 Then
                    ModCGetMenuNomIdx(lNomMenu, lNumIdx)
                    If lNomMenu = gNewForceModifierMenuNomMenu AndAlso lNumIdx = gNewForceModifierMenuNumIdx Then
                        gwNewRao.OngletRaoModif1.AfficherMenu(True)
                        Exit Sub
                    End If
                End If

                ' Any other task 2 becomes event 1, the answer handling in NewTraiteEvent.
                gpxRao.VBCEvent.iSetEvtCode(1)

            Case 3
                ModCGetMenuNomIdx(gPosMenuName, gPosNumIdx)
                gpxRao.VBCEvent.iSetEvtCode(9)
            Case 4
                gRaoTermo.HideMe()
                ModCGetMenuNomIdx(lNomMenu, lNumIdx)
                WriteTrace("Aucune réponse possible dans le menu <" & lNomMenu & ">")
                Dim lMsg As New MsgRao
                lMsg.TextMsg = "Aucune réponse possible dans le menu <" & lNomMenu & ">"
                lMsg.AsBtAnnul = 0
                lMsg.AsBtNon = 0
                lMsg.ShowDialog()
                lMsg.Dispose()
                ' After the message, code 3 makes NewTraiteEvent move to the next menu.
                gpxRao.VBCEvent.iSetEvtCode(3)
            Case 5
                gpxRao.VBCEvent.iSetEvtCode(5)

            Case 10
                gpxRao.VBCEvent.iSetEvtCode(6)

            Case 6
                gwNewRao.OngletRaoModif1.AfficherIndexAutre()
            Case 7
                gwNewRao.OngletRaoModif1.AfficherIndex(OngletRaoModif.E_TypeQuestion.Contact)
            Case 8
                gwNewRao.OngletRaoModif1.AfficherIndex(OngletRaoModif.E_TypeQuestion.Bien)
            Case 11
                gwNewRao.OngletRaoModif1.AfficherIndex(OngletRaoModif.E_TypeQuestion.Interv)
            Case 12
                gpxRao.VBCEvent.iSetEvtCode(10)
            Case 13
                gpxRao.VBCEvent.iSetEvtCode(11)

        End Select
    End Sub

    ''' <summary>
    ''' Adds the current menu and its answer to the modification list. It does nothing when
    ''' gNewMenuSuivantInterface is set or the native side reports no entry. The part is added first
    ''' when it differs from the current one. Entry 0 of the native answer tables is then read, the
    ''' menu text is cut at a "~" that follows at least one character, and the native tables are
    ''' freed.
    ''' </summary>
    Sub AjouterMenuNewInterface()

        If gNewMenuSuivantInterface Then
            Exit Sub
        End If

        If GetMenuNomIdxComplet(gpxRao) > 0 Then


            Dim lMenu As String
            Dim lReponse As String
            Dim lMenuNom As String
            Dim lIndex As Integer
            Dim lNumIndex As Integer
            Dim lPosMenu As Integer
            Dim lPosHistMenu As Integer
            Dim lMenuTypeIdx As Integer
            Dim lMenuSTypeIdx As Integer
            Dim lAuto As Boolean

            'AJOUTER PARTIE

            Dim lPartie As String = GetNomPartieRao()
            If ListeRaoModif.PartieEnCours Is Nothing OrElse ListeRaoModif.PartieEnCours.NomPartie <> lPartie Then
                ListeRaoModif.AjouterPartie(lPartie, gpxRao.VBCMenuRep.VbMenuRepSelect)
            End If

            GetVBCReponseRao(0, lIndex, lNumIndex, lMenu, lReponse, lAuto, lPosMenu, lMenuNom, lPosHistMenu, lMenuTypeIdx, lMenuSTypeIdx)

            If lMenu.IndexOf("~") > 0 Then
                lMenu = lMenu.Substring(0, lMenu.IndexOf("~"))
            End If

            ' Automatic answers never carry a flag. Non-automatic answers keep the flag the menu
            ' already has in gNewListeFlag, so a flag survives answering the menu again.
            Dim lFlag As Boolean = Not lAuto AndAlso IsMenuFlag(lMenuNom, lNumIndex)

            ' Index 0 goes to the part's own menus, and any other index goes under its index row.
            If lNumIndex = 0 Then
                ListeRaoModif.AjouterMenuPartie(lMenu, lReponse, lFlag, lAuto, lNumIndex, lPosMenu, lMenuNom)
            Else
                ListeRaoModif.AjouterMenuIndex(lMenu, lReponse, lFlag, lAuto, lNumIndex, lPosMenu, lMenuNom)
            End If

            If Not lAuto Then
                If lFlag Then
                    AjouterFlagRao(lMenuNom, lNumIndex)
                Else
                    SupprimerFlagRao(lMenuNom, lNumIndex)
                End If
            End If

            FreeVBCMenuRep()

        End If

    End Sub

    ''' <summary>
    ''' Same pattern for index rows. Only when NumIndexe is above 0 and the native side reports an
    ''' entry is the row added, with its history position and type codes; the native tables are then
    ''' freed.
    ''' </summary>
    Sub AjouterIndexNewInterface()
        If gNewMenuSuivantInterface Then
            Exit Sub
        End If

        If NumIndexe > 0 Then

            If ModC.GetMenuNomINDEXAComplet(gpxGlo, gpxRao) > 0 Then


                Dim lMenu As String
                Dim lReponse As String
                Dim lMenuNom As String
                Dim lIndex As Integer
                Dim lNumIndex As Integer
                Dim lPosMenu As Integer
                Dim lPosHistMenu As Integer
                Dim lMenuTypeIdx As Integer
                Dim lMenuSTypeIdx As Integer
                Dim lAuto As Boolean

                'AJOUTER PARTIE

                Dim lPartie As String = GetNomPartieRao()
                If (ListeRaoModif.PartieEnCours Is Nothing) OrElse (ListeRaoModif.PartieEnCours.NomPartie <> lPartie) Then
                    ListeRaoModif.AjouterPartie(lPartie, gpxRao.VBCMenuRep.VbMenuRepSelect)
                End If

                GetVBCReponseRao(0, lIndex, lNumIndex, lMenu, lReponse, lAuto, lPosMenu, lMenuNom, lPosHistMenu, lMenuTypeIdx, lMenuSTypeIdx)
                ListeRaoModif.AjouterIndex(lMenu, lNumIndex, lPosMenu, lMenuNom, lPosHistMenu, lMenuTypeIdx, lMenuSTypeIdx)

                FreeVBCMenuRep()

            End If


        End If
    End Sub

    Public Sub SupprimerFlagRao(ByVal pNomMenu As String, ByVal pNumIndex As Integer)
        If IsMenuFlag(pNomMenu, pNumIndex) Then
            gNewListeFlag.Remove(pNomMenu & "-" & pNumIndex)
        End If
    End Sub

    Function IsMenuFlag(ByVal pNomMenu As String, ByVal pNumIndex As Integer) As Boolean
        If gNewListeFlag.Contains(pNomMenu & "-" & pNumIndex) Then
            Return True
        End If
        Return False
    End Function

    Public Sub AjouterFlagRao(ByVal pNomMenu As String, ByVal pNumIndex As Integer)
        If Not IsMenuFlag(pNomMenu, pNumIndex) Then
            gNewListeFlag.Add(pNomMenu & "-" & pNumIndex)
        End If
    End Sub

    ''' <summary>
    ''' Writes one flag key per line to a file named after gNumActe, creating it or truncating an
    ''' existing one. An empty list leaves an empty file.
    ''' </summary>
    Public Sub ExportFlagRao()

        WriteTrace("  ExportFlagRao")

        Dim lsFichier As String
        lsFichier = "ROA_" & gNumActe & "_DtFlag.txt"

        Dim rappel_IO As IO.Stream = IO.File.Open("C:\Pelvimex\Authentic\Fichiers\" & lsFichier, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.ReadWrite)
        Dim rappel_file As New StreamWriter(rappel_IO)
        Dim toutou As String

        If Not gNewListeFlag Is Nothing AndAlso gNewListeFlag.Count > 0 Then
            For Each toutou In gNewListeFlag
                rappel_file.WriteLine(toutou)
            Next
        End If


        rappel_file.Close()

    End Sub

    ''' <summary>
    ''' Appends each line of the same file to gNewListeFlag without clearing the list or checking
    ''' for duplicates, so RazFlagRao must run first to start from an empty list. A missing file
    ''' makes File.Open throw to the caller.
    ''' </summary>
    Public Sub importFlagRao()
        WriteTrace("  importFlagRao")

        Dim lsFichier As String
        lsFichier = "ROA_" & gNumActe & "_DtFlag.txt"
        Dim rappel_IO As IO.Stream = IO.File.Open("C:\Pelvimex\Authentic\Fichiers\" & lsFichier, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Dim rappel_file As New StreamReader(rappel_IO)

        While Not rappel_file.EndOfStream
            gNewListeFlag.Add(rappel_file.ReadLine())
        End While

        rappel_file.Close()
    End Sub


    Public Sub RazFlagRao()
        WriteTrace("  RazFlagRao")

        gNewListeFlag.Clear()
    End Sub

    ''' <summary>
    ''' Waits for the next event while keeping the interface responsive. The event code is set to 0,
    ''' then every 80 ms messages are pumped, the style display is refreshed, a pending file change
    ''' is handled and GereEvt runs. A Word event of 1 or 2 sets code 9999 and records it in
    ''' gNewForceEvt. The loop exits once the code is non-zero, and the watcher is detached and
    ''' disposed.
    ''' </summary>
    Public Sub BoucleAttenteReponse()
        Dim WordFS As FileSystemWatcher
        Dim vPartieEvtOrig As String
        Dim vLabelEvt As String
        Dim vLabelMultiEvt() As String

        gWordEvt = 0
        gNewForceEvt = 0
        gNewEnAttenteReponse = True

        WordFS = New FileSystemWatcher
        WordFS.Path = "C:\Pelvimex\Authentic\exe\Evt\"
        WordFS.NotifyFilter = IO.NotifyFilters.LastWrite
        WordFS.Filter = "WordToRao.txt"
        AddHandler WordFS.Changed, AddressOf OnChanged
        WordFS.EnableRaisingEvents = True

        gpxRao.VBCEvent.iSetEvtCode(0)


        Do
            Application.DoEvents()
            Thread.Sleep(80)

            gwNewRao.OngletStyles1.UpdateSelectedStyle()

            ' A value of 2 is discarded and only 1 leads to FicChanged. Both are reset to 0, so
            ' each change is handled once.
            If gMonteFicEvt = 2 Then
                gMonteFicEvt = 0
            End If

            If gMonteFicEvt = 1 Then
                gMonteFicEvt = 0
                FicChanged()
            End If

            GereEvt(vPartieEvtOrig, vLabelEvt, vLabelMultiEvt)
            If gWordEvt = 1 Then
                gpxRao.VBCEvent.iSetEvtCode(9999)
                gNewForceEvt = 1

            End If
            If gWordEvt = 2 Then
                gpxRao.VBCEvent.iSetEvtCode(9999)
                gNewForceEvt = 2

            End If

        Loop Until gpxRao.VBCEvent.iGetEvtCode() <> 0

        gNewEnAttenteReponse = False

        RemoveHandler WordFS.Changed, AddressOf OnChanged
        WordFS.Dispose()

    End Sub


    ''' <summary>
    ''' Copies the part label from native memory and frees it, so it can be read only once per
    ''' native fill.
    ''' </summary>
    Function GetNomPartieRao() As String

        Dim lPartie As String = Marshal.PtrToStringAnsi(gpxRao.VBCMenuRep.VbMenuRepPartieLib)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepPartieLib)
        Return lPartie

    End Function

    ''' <summary>
    ''' Replaces the first "Epoux X-" token and the first "Epoux Y-" token with values read through
    ''' GetVariable. Each token is 9 characters: the 8 shown plus the character after the dash,
    ''' which prefixes the variable names. Index 0 is read as 1. When the "C_1" variable is "P", the
    ''' "C_2" code picks an H or F variable, with X and Y taking opposite ones for codes 1 and 2 and
    ''' X-H, Y-F for 3; otherwise the "M_5" variable is used.
    ''' </summary>
    Public Function MonsieurMadameXY(aRepStr As String, ByVal aNumIdx As Integer) As String
        Dim lPosIndice As Integer
        Dim lIdxXY As String
        Dim lSexe As String
        Dim lReponse As String

        lPosIndice = aRepStr.IndexOf("Epoux X-")
        If lPosIndice >= 0 Then
            lIdxXY = aRepStr.Substring(lPosIndice + 8, 1)
            If aNumIdx = 0 Then
                aNumIdx = 1
            End If

            lSexe = GetVariable(":" & lIdxXY & "C_1." & aNumIdx)

            If lSexe = "P" Then
                lReponse = GetVariable(":" & lIdxXY & "C_2." & aNumIdx)
                ' A code other than 1, 2 or 3 leaves the code itself as the replacement text.
                Select Case lReponse
                    Case "1"
                        lReponse = GetVariable(":" & lIdxXY & "H_92." & aNumIdx)
                    Case "2"
                        lReponse = GetVariable(":" & lIdxXY & "F_92." & aNumIdx)
                    Case "3"
                        lReponse = GetVariable(":" & lIdxXY & "H_92." & aNumIdx)
                End Select

            Else
                lReponse = GetVariable(":" & lIdxXY & "M_5." & aNumIdx)
            End If

            ' The 9 removed characters cover the whole token. For "Epoux X-1 est" at position 0,
            ' the value is inserted at 0 and " est" follows it.
            aRepStr = aRepStr.Remove(lPosIndice, 9)
            aRepStr = aRepStr.Insert(lPosIndice, lReponse)

        End If

        lPosIndice = aRepStr.IndexOf("Epoux Y-")
        If lPosIndice >= 0 Then
            lIdxXY = aRepStr.Substring(lPosIndice + 8, 1)
            If aNumIdx = 0 Then
                aNumIdx = 1
            End If
            lSexe = GetVariable(":" & lIdxXY & "C_1." & aNumIdx)

            If lSexe = "P" Then
                lReponse = GetVariable(":" & lIdxXY & "C_2." & aNumIdx)
                Select Case lReponse
                    Case "1"
                        lReponse = GetVariable(":" & lIdxXY & "F_92." & aNumIdx)
                    Case "2"
                        lReponse = GetVariable(":" & lIdxXY & "H_92." & aNumIdx)
                    Case "3"
                        lReponse = GetVariable(":" & lIdxXY & "F_92." & aNumIdx)
                End Select
            Else
                lReponse = GetVariable(":" & lIdxXY & "M_5." & aNumIdx)
            End If

            aRepStr = aRepStr.Remove(lPosIndice, 9)
            aRepStr = aRepStr.Insert(lPosIndice, lReponse)

        End If

        Return aRepStr

    End Function

    ''' <summary>
    ''' Variant used for INDEX menu labels. Only the X token is handled, and 22 characters from its
    ''' start are replaced, so shorter text after the token makes Remove throw. With "P", code 1 or
    ''' 2 joins the "_4" and "_3" variables of H or F with a space, and code 3 joins both pairs with
    ''' " et ".
    ''' </summary>
    Public Function MonsieurMadameXYComp(aRepStr As String, ByVal aNumIdx As Integer) As String
        Dim lPosIndice As Integer
        Dim lIdxXY As String
        Dim lSexe As String
        Dim lReponse As String

        lPosIndice = aRepStr.IndexOf("Epoux X-")
        If lPosIndice >= 0 Then
            lIdxXY = aRepStr.Substring(lPosIndice + 8, 1)
            If aNumIdx = 0 Then
                aNumIdx = 1
            End If

            lSexe = GetVariable(":" & lIdxXY & "C_1." & aNumIdx)

            If lSexe = "P" Then
                lReponse = GetVariable(":" & lIdxXY & "C_2." & aNumIdx)
                Select Case lReponse
                    Case "1"
                        Dim lNom As String = GetVariable(":" & lIdxXY & "H_4." & aNumIdx)
                        Dim lPrenom As String = GetVariable(":" & lIdxXY & "H_3." & aNumIdx)
                        lReponse = lNom & " " & lPrenom


                    Case "2"
                        Dim lNom As String = GetVariable(":" & lIdxXY & "F_4." & aNumIdx)
                        Dim lPrenom As String = GetVariable(":" & lIdxXY & "F_3." & aNumIdx)
                        lReponse = lNom & " " & lPrenom


                    Case "3"
                        Dim lNom As String = GetVariable(":" & lIdxXY & "H_4." & aNumIdx)
                        Dim lPrenom As String = GetVariable(":" & lIdxXY & "H_3." & aNumIdx)
                        lReponse = lNom & " " & lPrenom
                        lNom = GetVariable(":" & lIdxXY & "F_4." & aNumIdx)
                        lPrenom = GetVariable(":" & lIdxXY & "F_3." & aNumIdx)
                        lReponse &= " et " & lNom & " " & lPrenom
                End Select

            Else
                lReponse = GetVariable(":" & lIdxXY & "M_5." & aNumIdx)
            End If

            aRepStr = aRepStr.Remove(lPosIndice, 22)
            aRepStr = aRepStr.Insert(lPosIndice, lReponse)

        End If

        Return aRepStr

    End Function

    '----------------------------------------------------------------
    '----------------------------------------------------------------
    '----------------------------------------------------------------

    Public Sub GetVBCReponseRao(pOffset As Integer,
                        ByRef pIndex As Integer,
                        ByRef pNumIndex As Integer,
                        ByRef pMenu As String,
                        ByRef pReponse As String,
                        ByRef pAuto As Boolean,
                        ByRef pPosMenu As Integer,
                        ByRef pMenuNom As String,
                        ByRef pPosHistMenu As Integer,
                        ByRef pMenuTypeIdx As Integer,
                        ByRef pMenuSTypeIdx As Integer)

        ' Reads entry pOffset/4 of the native answer tables. Int32 tables are addressed by the
        ' byte offset itself and pointer tables by (pOffset\4)*IntPtr.Size, so pOffset must be a
        ' multiple of 4. Offset 8 reads the third entry, at byte 16 of a pointer table on 64-bit.
        ' Each string is freed once copied; the tables themselves are freed by FreeVBCMenuRep.
        pIndex = Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabIdx, pOffset)
        pNumIndex = Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabNumIdx, pOffset)
        pPosMenu = Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabPosMenu, pOffset)

        Dim lMenuVar As IntPtr = Marshal.ReadIntPtr(gpxRao.VBCMenuRep.VbMenuRepTabMenuNom, (pOffset \ 4) * IntPtr.Size)
        pMenuNom = Marshal.PtrToStringAnsi(lMenuVar)
        Marshal.FreeCoTaskMem(lMenuVar)

        lMenuVar = Marshal.ReadIntPtr(gpxRao.VBCMenuRep.VbMenuRepTabMenu, (pOffset \ 4) * IntPtr.Size)
        pMenu = Marshal.PtrToStringAnsi(lMenuVar)
        Marshal.FreeCoTaskMem(lMenuVar)

        ' INDEX menus get the fuller name substitution of MonsieurMadameXYComp. Answer text always
        ' goes through MonsieurMadameXY.
        If pMenuNom.StartsWith("INDEX") Then
            pMenu = MonsieurMadameXYComp(pMenu, pNumIndex)
        Else
            pMenu = MonsieurMadameXY(pMenu, pNumIndex)
        End If


        lMenuVar = Marshal.ReadIntPtr(gpxRao.VBCMenuRep.VbMenuRepTabRep, (pOffset \ 4) * IntPtr.Size)
        pReponse = Marshal.PtrToStringAnsi(lMenuVar)
        Marshal.FreeCoTaskMem(lMenuVar)

        pReponse = MonsieurMadameXY(pReponse, pNumIndex)

        If Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabAuto, pOffset) = 1 Then
            pAuto = True
        Else
            pAuto = False
        End If
        ' These three come from the current index record, not from the tables, so they are the
        ' same for every offset.
        pPosHistMenu = gpxRao.VBCIndex.VbPosHistMenuINDEXA
        pMenuTypeIdx = gpxRao.VBCIndex.VbMenuTypeIdx
        pMenuSTypeIdx = gpxRao.VBCIndex.VbMenuSTypeIdx

    End Sub

    '----------------------------------------------------------------
    '----------------------------------------------------------------
    '----------------------------------------------------------------

    Private Function GetVBCNumIdx(pOffset As Integer) As Integer
        ' Reads one value and then frees the whole native table, so any later read of that table
        ' needs a new native fill.
        GetVBCNumIdx = Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabNumIdx, pOffset)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabNumIdx)
        Return GetVBCNumIdx
    End Function

    '----------------------------------------------------------------
    '----------------------------------------------------------------
    '----------------------------------------------------------------

    Private Function GetVBCPosMenu(pOffset As Integer) As Integer
        ' Same pattern as GetVBCNumIdx, for the position table.
        GetVBCPosMenu = Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabPosMenu, pOffset)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabPosMenu)
        Return GetVBCPosMenu
    End Function

    '----------------------------------------------------------------
    '----------------------------------------------------------------
    '----------------------------------------------------------------

    Private Function GetVBCMenuNom(pOffset As Integer) As String
        ' Frees only the copied string and leaves the name table in place for further reads.
        Dim lMenuVar As IntPtr = Marshal.ReadIntPtr(gpxRao.VBCMenuRep.VbMenuRepTabMenuNom, (pOffset \ 4) * IntPtr.Size)
        GetVBCMenuNom = Marshal.PtrToStringAnsi(lMenuVar)
        Marshal.FreeCoTaskMem(lMenuVar)
        Return GetVBCMenuNom
    End Function

    ''' <summary>
    ''' Asks the native side for the current menu, copies and frees the name, and reads the index
    ''' from the index record. Each call refreshes both values from native state.
    ''' </summary>
    Public Sub ModCGetMenuNomIdx(ByRef sNomMenu As String, ByRef NumIdx As Integer)
        GetMenuNomIdx(gpxRao)
        sNomMenu = Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuNom)
        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuNom)
        NumIdx = gpxRao.VBCIndex.VbIdxNum
    End Sub

    ''' <summary>
    ''' Same as ModCGetMenuNomIdx for the preceding menu. It overwrites the same native fields.
    ''' </summary>
    Public Sub ModCGetMenuNomIdxPrecedent(ByRef sNomMenu As String, ByRef NumIdx As Integer)
        GetMenuNomIdxPrecedent(gpxRao)
        sNomMenu = Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuNom)
        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuNom)
        NumIdx = gpxRao.VBCIndex.VbIdxNum
    End Sub

    ''' <summary>
    ''' Fills the menu name, its question text and three parallel answer arrays sized by VbNbRep; a
    ''' count of 0 gives empty arrays. String pointers are read at I*IntPtr.Size and Int32 values at
    ''' I*4. Each string is freed once copied, and the three tables are freed at the end.
    ''' </summary>
    Public Sub ModCGetMenuRep(ByRef sNomMenu As String,
                              ByRef pQuestion As String,
                              ByRef pTabRep() As String,
                              ByRef pTabPosRep() As Integer,
                              ByRef pTabNumRepRao() As Integer)

        Dim lReponseVar As IntPtr
        Dim lReponseStr As String

        Dim I As Integer

        NewGetMenuRep(gpxRao)


        sNomMenu = Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuNom)
        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuNom)

        pQuestion = Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuLib)
        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuLib)


        ReDim pTabNumRepRao(gpxRao.VBCWhatToAff.VbNbRep - 1)
        ReDim pTabPosRep(gpxRao.VBCWhatToAff.VbNbRep - 1)
        ReDim pTabRep(gpxRao.VBCWhatToAff.VbNbRep - 1)
        For I = 0 To gpxRao.VBCWhatToAff.VbNbRep - 1
            lReponseVar = Marshal.ReadIntPtr(gpxRao.VBCWhatToAff.VbTabRep, I * IntPtr.Size)
            lReponseStr = Marshal.PtrToStringAnsi(lReponseVar)
            Marshal.FreeCoTaskMem(lReponseVar)
            pTabRep(I) = lReponseStr
            pTabPosRep(I) = Marshal.ReadInt32(gpxRao.VBCWhatToAff.VbTabPosRepRao, I * 4)
            pTabNumRepRao(I) = Marshal.ReadInt32(gpxRao.VBCWhatToAff.VbTabNumRepRao, I * 4)
        Next

        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbTabRep)
        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbTabPosRepRao)
        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbTabNumRepRao)

    End Sub

    ''' <summary>
    ''' Returns the clause names the native side expects for the current menu, without the
    ''' "menu-index-" prefix, which ControleClausesInDoc adds when comparing. Base names come first.
    ''' For LST_CAR and BCL_ menus, the numbered item names are appended after all base names,
    ''' following the same counting rules as the insertion code in event 1.
    ''' </summary>
    Public Function ModCGetClauseInserer() As String()
        Dim lMenuVar As IntPtr

        Dim lMenuOuNomClause As String
        Dim lMenuNomClauseIdx As String
        Dim lNumIdx As Integer
        Dim lNbClauses As Integer

        'par construction, lNbClauses > 0 sinon RAO se serait terminée
        GetClauseInserer(gpxRao)

        lMenuOuNomClause = Marshal.PtrToStringAnsi(gpxRao.VBCClause.VbClauseNomMenu)
        Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseNomMenu)
        lNumIdx = gpxRao.VBCClause.vbClauseIndex
        lNbClauses = gpxRao.VBCClause.VbClauseNb

        ' Declaring the array with lNbClauses - 1 gives an empty array when the count is 0.
        Dim lTabChoix(lNbClauses - 1) As String
        Dim i As Integer
        For i = 0 To lNbClauses - 1
            lMenuVar = Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, i * IntPtr.Size)
            lTabChoix(i) = Marshal.PtrToStringAnsi(lMenuVar)
            Marshal.FreeCoTaskMem(lMenuVar)
        Next

        If lMenuOuNomClause.StartsWith("LST_CAR") Then

            Dim lMenuNomClauseNo As Integer
            Dim lMenuNomClause As String
            Dim lNbValAff As Integer
            Dim i2 As Integer

            For lMenuNomClauseNo = 0 To lNbClauses - 1
                lMenuNomClause = lTabChoix(lMenuNomClauseNo)
                lMenuNomClauseIdx = lMenuOuNomClause & "-" & lNumIdx & "-" & lMenuNomClause

                Dim lTabLibVar(0) As String
                Dim lTabVar(0) As String
                Dim lTabNbVar(0) As String
                Dim lTabTypVar(0) As String
                Dim lNumIdxStr As String

                If lNumIdx = 0 Then
                    lNumIdxStr = "1"
                Else
                    lNumIdxStr = lNumIdx
                End If


                lTabLibVar(0) = ":1B_500." & lNumIdxStr
                VBGetTabVarFromC(lTabLibVar, lTabVar, lTabNbVar, lTabTypVar, 1, 0)


                Try
                    lNbValAff = Math.Min(CInt(lTabNbVar(0)), 302)

                    For i2 = 0 To lNbValAff - 1
                        lTabLibVar(0) = ":1B_608_" & (i2 + 1) & "." & lNumIdxStr
                        VBGetTabVarFromC(lTabLibVar, lTabVar, lTabNbVar, lTabTypVar, 1, 0)
                        If lTabNbVar(0) <> "0" Then
                            Dim lNomClauseAInserer As String = lMenuNomClauseIdx & (i2 + 1)
                            Dim lNomClauseSuivante As String = lMenuNomClause & (i2 + 1)

                            ' Grows the result by one slot per kept item. With base [X] and three
                            ' items whose variables are non-zero, the result is [X, X1, X2, X3].
                            ReDim Preserve lTabChoix(lTabChoix.Length)
                            lTabChoix(lTabChoix.Length - 1) = lNomClauseSuivante

                        End If
                    Next
                Catch ex As Exception
                End Try
            Next
        End If

        If lMenuOuNomClause.StartsWith("BCL_") Then
            Dim lMenuNomClauseNo As Integer
            Dim lMenuNomClauseVar As IntPtr
            Dim lMenuNomClause As String
            Dim lNbValAff As Integer
            Dim i2 As Integer

            ' Loops over the base names only, because the native count does not include the names
            ' appended above.
            Dim lMenuNomClauseNb As Integer = gpxRao.VBCClause.VbClauseNb - 1

            If lMenuNomClauseNb >= 0 Then

                lMenuNomClauseNo = 0
                For i1 As Integer = 0 To lMenuNomClauseNb
                    lMenuNomClause = lTabChoix(i1)
                    lMenuNomClauseIdx = lMenuOuNomClause & "-" & lNumIdx & "-" & lMenuNomClause
                    lMenuNomClauseNo = lMenuNomClauseNo + IntPtr.Size

                    Dim lTabLibVar(0) As String
                    Dim lTabVar(0) As String
                    Dim lTabNbVar(0) As String
                    Dim lTabTypVar(0) As String
                    Dim lNumIdxStr As String

                    If lNumIdx = 0 Then
                        lNumIdxStr = "1"
                    Else
                        lNumIdxStr = lNumIdx
                    End If

                    Dim lMenu As String
                    GetMenuLibVB(gpxRao)
                    lMenu = Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuLib)
                    Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuLib)

                    lTabLibVar(0) = ":" & lMenu & "." & lNumIdxStr
                    VBGetTabVarFromC(lTabLibVar, lTabVar, lTabNbVar, lTabTypVar, 1, 0)

                    Try
                        lNbValAff = Math.Min(CInt(lTabNbVar(0)), 999)

                        For i2 = 0 To lNbValAff - 1
                            Dim lNomClauseAInserer As String = lMenuNomClauseIdx & (i2 + 1)
                            Dim lNomClauseSuivante As String = lMenuNomClause & (i2 + 1)

                            ReDim Preserve lTabChoix(lTabChoix.Length)
                            lTabChoix(lTabChoix.Length - 1) = lNomClauseSuivante

                        Next
                    Catch ex As Exception
                        WriteTrace("Impossible de récupérer le nombre de lots de la balise BCL.")
                    End Try
                Next
            End If
            Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseTab)
        End If 'End If lMenuOuNomClause.StartsWith("BCL_") Then

        Return lTabChoix
    End Function

    ''' <summary>
    ''' Frees every native answer table after GetVBCReponseRao has read it. The pointers are not
    ''' cleared, so the tables must not be read again until the native side refills them.
    ''' </summary>
    Public Sub FreeVBCMenuRep()

        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabAuto)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabIdx)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabMenu)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabMenuNom)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabNumIdx)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabPosMenu)
        Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabRep)

    End Sub


    ''' <summary>
    ''' Returns True unconditionally, so every detected order mismatch leads straight to a rebuild.
    ''' </summary>
    Public Function AfficherMessageIncoherenceMenu() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Brings the user window forward and asks Word to select the clause block of a menu
    ''' occurrence. On a return of 1, it activates Word and scrolls the selection into view; if the
    ''' selection is empty it steps one character left, then refreshes the screen.
    ''' </summary>
    Public Sub GotoInDoc(ByVal aNomMenu As String, ByVal aNumIdx As Integer)

        If gNewUserWindowActive Then
            gNewUserWindow.Activate()
        End If

        Dim lRetour As Integer = gMonWord.Run("GotoClause", gActe0Doc, aNomMenu, aNumIdx)

        If (lRetour = 1) Then
            gMonWord.Activate()
            gMonWord.ActiveWindow.Activate()
            gMonWord.ActiveWindow.ScrollIntoView(gMonWord.ActiveWindow.Selection.Range, False)

            If gMonWord.Selection.Text = "" Then
                gMonWord.Selection.MoveLeft(Word.WdUnits.wdCharacter, 1)
            End If
            gMonWord.Application.ScreenRefresh()
        End If

    End Sub

    ''' <summary>
    ''' Same display steps for a full "menu-index-clause" name. aSelectAddin is passed through to
    ''' the macro.
    ''' </summary>
    Public Sub GotoInDoc(ByVal aNomMenuIndexClause As String, ByVal aSelectAddin As Boolean)

        If gNewUserWindowActive Then
            gNewUserWindow.Activate()
        End If

        Dim lRetour As Integer = gMonWord.Run("GotoMenuIndexClause", gActe0Doc, aNomMenuIndexClause, aSelectAddin)

        If (lRetour = 1) Then
            gMonWord.Activate()
            gMonWord.ActiveWindow.Activate()
            gMonWord.ActiveWindow.ScrollIntoView(gMonWord.ActiveWindow.Selection.Range, False)

            If gMonWord.Selection.Text = "" Then
                gMonWord.Selection.MoveLeft(Word.WdUnits.wdCharacter, 1)
            End If
            gMonWord.Application.ScreenRefresh()
        End If

    End Sub


    ''' <summary>
    ''' Saves the main document when more than ten minutes have passed since the last automatic
    ''' save; the first call only starts the clock. The time is updated only after a successful
    ''' save, so a failing save is retried on every later call.
    ''' </summary>
    Public Sub ControleSauvegardeAutomatique()

        If gHeureDerniereSauvegardeAuto = Nothing Then
            gHeureDerniereSauvegardeAuto = Date.Now
        End If

        If (Date.Now - gHeureDerniereSauvegardeAuto).TotalMinutes > 10 Then
            Try
                gActe0Doc.Save()
                System.Windows.Forms.Application.DoEvents()
                gHeureDerniereSauvegardeAuto = Date.Now
            Catch ex As Exception
                WriteTrace(" Echec gActe0Doc.Save()")
                WriteTraceException(ex)
            End Try


        End If

    End Sub


End Module
