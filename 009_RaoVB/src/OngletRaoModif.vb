' Runs the question-and-answer panel of the drafting tab: AfficherMenu, AfficherIndex and
' AfficherIndexAutre read the current question from the engine state held in gpxRao, fill ListRep,
' and then either answer it themselves (preselection, cb6sens or cbChoixDefaut mode) or call
' BoucleAttenteReponse to wait for the user. While gNewEnAttenteReponse is set, the ListRep key
' and mouse handlers send the chosen row to ValidationMenu, ValidationIndex or
' ValidationIndexAutre, chosen by gTypeQuestion. Those methods return the answer by setting an
' event code, and for menus a return value, on gpxRao.VBCEvent. Strings and tables the engine
' returns are copied with Marshal, and their native buffers are freed with FreeCoTaskMem.
' gTabNumIdx and gTabLibIdx carry index choices from one index question to the next, and
' gNewRaoDejaFaite records which wait state the tab is in; the rest of the class handles the
' drafting list laraoModif, its flags and filters, and the side windows.
Imports Authentic.Windows.Forms
Imports System.Runtime.InteropServices

Public Class OngletRaoModif
    Private Shared log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(OngletRaoModif))

    ''' <summary>
    ''' Kind of question on screen, stored in gTypeQuestion. The input handlers send Menu to
    ''' ValidationMenu, Autre to ValidationIndexAutre, and Interv, Bien and Contact all to
    ''' ValidationIndex.
    ''' </summary>
    Public Enum E_TypeQuestion
        Menu = 0
        Interv = 1
        Bien = 2
        Contact = 3
        Autre = 4
    End Enum

    ''' <summary>
    ''' Menu name and index number of the current question. AfficherMenu and ModifierMenu set them;
    ''' flagging, cb6sens choices and the list truncation in ValidationMenu read them.
    ''' </summary>
    Public gNomMenu As String
    Public gNumIdx As Integer

    ''' <summary>
    ''' Parallel arrays filled by ModCGetMenuRep, one entry per reply, in the same order as ListRep
    ''' rows: reply text, reply position (used for clause lookup and VbLastRep), and reply number
    ''' (matched against preselection and cb6sens choices).
    ''' </summary>
    Private gTabRepRao() As String
    Private gTabPosRepRao() As Integer
    Private gTabNumRepRao() As Integer

    ''' <summary>
    ''' Reply position whose clauses are shown in gFenAffClause. A second click on the same image
    ''' closes the window instead of refreshing it.
    ''' </summary>
    Private gLastShowClause As Integer
    Private gFenAffClause As FenAffClause

    Private gTypeQuestion As E_TypeQuestion

    ''' <summary>
    ''' Only cbChoixDefaut and cb6sens modes react here. In cbChoixDefaut mode the question panel is
    ''' shown. In cb6sens mode the 6sens window is hidden instead, so the True/False pair swaps the
    ''' two; in manual mode both methods do nothing.
    ''' </summary>
    Public Sub pnlQuestionRaoVisibleTrue()
        If gwNewRao.OngletModele1.cbChoixDefaut.Checked Then
            pnlQuestionRao.Visible = True
        ElseIf gwNewRao.OngletModele1.cb6sens.Checked Then
            Mod6emeSens.HideFen6emeSens()
        End If
    End Sub

    ''' <summary>
    ''' Reverse of the method above: hides the panel, or shows the 6sens window if it is not already
    ''' visible.
    ''' </summary>
    Public Sub pnlQuestionRaoVisibleFalse()
        If gwNewRao.OngletModele1.cbChoixDefaut.Checked Then
            pnlQuestionRao.Visible = False
        ElseIf gwNewRao.OngletModele1.cb6sens.Checked Then
            If Not Mod6emeSens.Fen6emeSensVisible Then
                Mod6emeSens.ShowFen6emeSens()
            End If
        End If
    End Sub

    ''' <summary>
    ''' 50 is the collapsed position set by AfficherSplitterFinRao. The splitter is only reopened to
    ''' 253 from exactly 50, so a position the user set by dragging is kept.
    ''' </summary>
    Public Sub AfficherSplitterRaoEnCours()
        If gwNewRao.OngletRaoModif1.Splitter1.SplitPosition = 50 Then
            gwNewRao.OngletRaoModif1.Splitter1.SplitPosition = 253
        End If
        If gwNewRao.OngletModele1.cb6sens.Checked Then
            If Not Mod6emeSens.Fen6emeSensVisible Then
                Mod6emeSens.ShowFen6emeSens()
            End If
        End If
    End Sub

    Public Sub AfficherSplitterFinRao()
        gwNewRao.OngletRaoModif1.Splitter1.SplitPosition = 50
        If gwNewRao.OngletModele1.cb6sens.Checked Then
            Mod6emeSens.HideFen6emeSens()
        End If
    End Sub

    ''' <summary>
    ''' Prepares the tab before drafting starts. Marker files in the Options folder turn optional
    ''' buttons on, the preselection model is loaded, and on a first run (gNewRaoDejaFaite = 0) the
    ''' list is reset and a start request is written to the event file. Pass pLancerRao = False to
    ''' prepare the tab without sending that request.
    ''' </summary>
    Public Sub Charger(Optional ByVal pLancerRao As Boolean = True)

        gwNewRao.OngletRaoVisu1.larao.ClearAllChildControls()

        ' Each button appears only when its marker file exists; none of the files is read.
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
            gwNewRao.OngletRaoModif1.pbBuffer.Visible = True
        End If

        If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\ClausesSuppr.txt") Then
            gwNewRao.OngletRaoModif1.pbClauseSuppr.Visible = True
        End If

        If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\Memo.txt") Then
            gwNewRao.OngletRaoModif1.BtnMemo.Visible = True
        Else
            ' The shift runs only while BtnMemo is still visible and hides it in the same step, so
            ' the five controls move 24 pixels right once to close the gap, not on every call.
            If gwNewRao.OngletRaoModif1.BtnMemo.Visible Then
                gwNewRao.OngletRaoModif1.BtnMemo.Visible = False
                gwNewRao.OngletRaoModif1.pbDevelopperParties.Left = gwNewRao.OngletRaoModif1.pbDevelopperParties.Left + 24
                gwNewRao.OngletRaoModif1.pbReduireParties.Left = gwNewRao.OngletRaoModif1.pbReduireParties.Left + 24
                gwNewRao.OngletRaoModif1.btnRedaction.Left = gwNewRao.OngletRaoModif1.btnRedaction.Left + 24
                gwNewRao.OngletRaoModif1.btnVueRao.Left = gwNewRao.OngletRaoModif1.btnVueRao.Left + 24
                gwNewRao.OngletRaoModif1.btnMenuRi.Left = gwNewRao.OngletRaoModif1.btnMenuRi.Left + 24
            End If
        End If

        '06/07/2009 preselection buffer etude
        If gwNewRao.OngletModele1.cbPreselectionPelvimex.Checked = True Then
            gStrDtPre = "Ft"
            gStrNumPre = CStr(gwNewRao.OngletModele1.gPreselectionsPelvimex)
        End If
        ' This is tested after the Pelvimex choice, so the study preselection wins when both boxes
        ' are checked.
        If gwNewRao.OngletModele1.cbPreselectionEtude.Checked = True Then
            gStrDtPre = "Dt"
            gStrNumPre = CStr(gwNewRao.OngletModele1.gPreselectionsEtude)
        End If
        ' "-1" means a preselection box is checked but no model was picked.
        ' ChargeModelePreselection runs only when a model type ("Ft" or "Dt") was set.
        If gStrNumPre = "-1" Then
            MsgBox("Vous n'avez pas choisi le modèle de préselection à utiliser.")
        ElseIf gStrDtPre <> "" Then
            'News 01/06/2009
            ChargeModelePreselection()
        End If

        If gNewRaoDejaFaite = 0 Then
            ListeRaoModif.ClearListe()

            ' Index 1 makes cbAffichage_SelectedIndexChanged hide automatic menus.
            cbAffichage.SelectedIndex = 1
            cbFlagRao.Checked = False

            AfficherSplitterRaoEnCours()

            If pLancerRao Then
                ' The request line is followed by the name of the active document on the next
                ' line; btnRedaction writes the forced variant of the same request.
                SetFic("C:\Pelvimex\Authentic\exe\Evt\WordToRao.txt", "DEMARRAGERAO" + vbCrLf + gActe0Doc.Name)
            End If
        Else
        End If
    End Sub

    ''' <summary>
    ''' Ends a drafting pass. It exports choices, indexes, inserted clauses and flags, saves the
    ''' document, collapses the splitter, and switches from automatic to manual mode before waiting
    ''' for further input. Once the wait returns, the splitter and panel are restored for continued
    ''' editing.
    ''' </summary>
    Public Sub FinRao()
        WriteTrace("FinRao")
        MasquerQuestion()

        gNewRecupHasBeenMade = False

        ' The exports come before Save so that the saved document includes them. A failed save is
        ' only traced, and gHeureDerniereSauvegardeAuto then keeps its previous time.
        VBCExportDtChoix(gpxGlo, gpxRao)
        VBCExportDtIndexa(gpxGlo, gpxRao)
        ExportInsertClause()
        ExportFlagRao()

        Try
            gActe0Doc.Save()
            gHeureDerniereSauvegardeAuto = Date.Now
        Catch exp As Exception
            WriteTrace(" Echec gActe0Doc.Save()")
            WriteTraceException(exp)
        End Try

        pnlQuestionRaoVisibleTrue()

        AfficherSplitterFinRao()

        cbFlagRao.Visible = False


        gNewRaoDejaFaite = 1

        ' If cbChoixDefaut or cb6sens stays checked, later questions would be answered
        ' automatically again; switching to cbRedactionManuelle makes them wait for the user.
        If gwNewRao.OngletModele1.cbChoixDefaut.Checked Or gwNewRao.OngletModele1.cb6sens.Checked Then
            gwNewRao.OngletModele1.cbChoixDefaut.Checked = False
            gwNewRao.OngletModele1.cb6sens.Checked = False
            gwNewRao.OngletModele1.cbRedactionManuelle.Checked = True
        End If

        ActiveUserWindow()

        BoucleAttenteReponse()

        AfficherSplitterRaoEnCours()

        pnlQuestionRaoVisibleFalse()

    End Sub

    Public Sub MasquerQuestion()
        Question.Text = ""
        ListRep.Items.Clear()
    End Sub

    ''' <summary>
    ''' Asks for a new index number with "N1 : Nouvel index." as its only reply. The label comes
    ''' from GetMenuLibVB; when it is empty the question reads "Numéro d'index ?".
    ''' </summary>
    Public Sub AfficherIndexAutre()
        Dim l_Question As String

        pnlQuestionRaoVisibleFalse()

        gpxRao.VBCEvent.iSetEvtCode(0)
        VideMessage()
        pbFlag.Visible = False
        cbFlagRao.Visible = False
        cbFlagRao.Checked = False
        btnPrecedent.Visible = False

        GetMenuLibVB(gpxRao)
        ' The engine returns an ANSI string in task memory. It is copied into a managed string
        ' first and then freed, so VbMenuLib must not be read again after this.
        l_Question = Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuLib)
        Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuLib)
        If l_Question = "" Then
            Question.Text = "Numéro d'index ?"
        Else
            Question.Text = "Numéro d'index : " + l_Question
        End If

        ListRep.Items.Clear()
        ListRep.Items.Add("N1 : Nouvel index.")

        gTypeQuestion = E_TypeQuestion.Autre

        btQuitter.Visible = True

        ListRep.Focus()

        ' In automatic modes, if at least one index already exists, event code 8 is returned and
        ' the index arrays are reset; with none, a new index is created at once through
        ' ValidationIndexAutre. Either way there is no wait.
        If gwNewRao.OngletModele1.cbChoixDefaut.Checked OrElse gwNewRao.OngletModele1.cb6sens.Checked Then


            GetLastIdxNum(gpxRao)
            If gpxRao.VBCIndex.VbNbIdx >= 1 Then
                gpxRao.VBCEvent.iSetEvtCode(8)

                NumIndexe = 0
                gTabNumIdx = Nothing
                gTabLibIdx = Nothing
            Else
                ValidationIndexAutre()
            End If

            btQuitter.Visible = False

        Else
            ' Before waiting for the user, any pending buffer content is written to the document
            ' and the buffer window is hidden. gNewRaoDejaFaite = 4 marks this wait.
            If Not gAglaeBuffer Is Nothing Then
                gAglaeBuffer.AglaeBufferToDoc(True, True, True)
            End If
            If gBufferActif <> 0 And gBufferFlag = 1 Then
                BufferToDoc()
                OuvrirBuffer(0)
            End If

            FenBufferHide()
            gNewRaoDejaFaite = 4
            pnlQuestionRaoVisibleTrue()
            BoucleAttenteReponse()
            pnlQuestionRaoVisibleFalse()
            btQuitter.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Shows a pick list of existing indexes. On the first call the table comes from GetTabBien,
    ''' GetTabInterve or GetTabContact; later calls reuse what is left in gTabNumIdx and gTabLibIdx,
    ''' because each ValidationIndex removes the entry it chose. The last stored entry becomes
    ''' NumIndexe. For subtype 1 it is taken without showing a list; otherwise the list is answered
    ''' automatically or the method waits for the user.
    ''' </summary>
    Public Sub AfficherIndex(ByVal pTypeQuestion As E_TypeQuestion)

        Dim I As Integer
        Dim Cpt As Integer

        Dim lTaillePtr As Integer
        Dim lTmpPtr As IntPtr
        Dim lTabPtr As IntPtr
        Dim lTmpLib As String
        Dim lXVBCTABVARIABLE As XVBCTABVARIABLE

        pnlQuestionRaoVisibleFalse()


        gpxRao.VBCEvent.iSetEvtCode(0)
        VideMessage()
        pbFlag.Visible = False
        cbFlagRao.Visible = False
        cbFlagRao.Checked = False
        btnPrecedent.Visible = False

        NumIndexe = 0
        ' gTabNumIdx not Nothing means an earlier index question is still in progress, and its
        ' saved question text is reused.
        If gTabNumIdx Is Nothing Then
            lTaillePtr = 4 * IntPtr.Size

            lXVBCTABVARIABLE.VbNbVar = 0
            lXVBCTABVARIABLE.VbTabVar = lTabPtr


            Select Case pTypeQuestion
                Case E_TypeQuestion.Bien
                    GetTabBien(lXVBCTABVARIABLE, gpxGlo, gpxRao)
                Case E_TypeQuestion.Interv
                    GetTabInterve(lXVBCTABVARIABLE, gpxGlo, gpxRao)
                Case E_TypeQuestion.Contact
                    GetTabContact(lXVBCTABVARIABLE, gpxGlo, gpxRao)
            End Select
            Cpt = lXVBCTABVARIABLE.VbNbVar
            lTabPtr = lXVBCTABVARIABLE.VbTabVar

            ' Row 0 holds the question label, not an index. Its string is copied and then freed.
            lTmpPtr = Marshal.ReadIntPtr(lTabPtr, 0 * lTaillePtr)

            lTmpLib = Marshal.PtrToStringAnsi(lTmpPtr)
            Question.Text = vbCrLf + " Sélection : " + lTmpLib
            gQuestionText = Question.Text
            If Not lTmpPtr.Equals(IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(lTmpPtr)
            End If

            ' Slot 0 of both arrays is a placeholder holding 0; the real entries go into slots 1
            ' to Cpt-1.
            ReDim gTabLibIdx(Cpt - 1)
            ReDim gTabNumIdx(Cpt - 1)
            gTabNumIdx(0) = 0

            ' Rows are stored in reverse order. With Cpt = 4 and rows "012 …", "007 …", "003 …",
            ' gTabNumIdx becomes {0, 3, 7, 12}, so row 1 ends up in the last slot and becomes
            ' NumIndexe.
            For I = 1 To Cpt - 1
                lTmpPtr = Marshal.ReadIntPtr(lTabPtr, I * lTaillePtr)

                lTmpLib = Marshal.PtrToStringAnsi(lTmpPtr)

                ' The first three characters are parsed as the index number. After
                ' MonsieurMadameXYComp, the stored label is everything after the fourth character.
                gTabNumIdx(Cpt - I) = CInt(Mid(lTmpLib, 1, 3))

                lTmpLib = MonsieurMadameXYComp(lTmpLib, CInt(Mid(lTmpLib, 1, 3)))
                gTabLibIdx(Cpt - I) = lTmpLib.Substring(4)

                If Not lTmpPtr.Equals(IntPtr.Zero) Then
                    Marshal.FreeCoTaskMem(lTmpPtr)
                End If
            Next

            Marshal.FreeCoTaskMem(lTabPtr)

            ' With Cpt = 1 only the label row came back. For subtypes 0 to 3, if GetNbIdxMax then
            ' reports no index at all, a single entry numbered 1 is made up so that there is still
            ' one index to take. It uses the last string read, which is the question label.
            If Cpt = 1 And (gpxRao.VBCIndex.VbMenuSTypeIdx = 1 Or gpxRao.VBCIndex.VbMenuSTypeIdx = 0 Or gpxRao.VBCIndex.VbMenuSTypeIdx = 2 Or gpxRao.VBCIndex.VbMenuSTypeIdx = 3) Then 'ON FORCE L'INDEXAGE D'UN INDEX
                GetNbIdxMax(gpxRao)
                If gpxRao.VBCIndex.VbNbIdx = 0 Then 'ICI ON TRAITE LE CAS D'UN INDEX FANTOME QUI NE DOIT PAS ETRE PRESELECTIONNE
                    WriteTrace("ATTENTION : INDEX FANTOME")
                    Cpt = 2
                    ReDim gTabLibIdx(Cpt - 1)
                    ReDim gTabNumIdx(Cpt - 1)
                    gTabNumIdx(1) = 1
                    gTabLibIdx(1) = lTmpLib
                End If
            End If
        Else
            Question.Text = gQuestionText
        End If

        ' The last slot is taken as the index to use. For Cpt = 1 this is the placeholder 0 and
        ' the arrays are cleared. For subtype 1 the taken entry is removed right away, so the next
        ' call continues with the one before it.
        NumIndexe = gTabNumIdx(UBound(gTabNumIdx))
        If UBound(gTabNumIdx) > 0 Then
            If gpxRao.VBCIndex.VbMenuSTypeIdx = 1 Then
                ReDim Preserve gTabNumIdx(UBound(gTabNumIdx) - 1)
                ReDim Preserve gTabLibIdx(UBound(gTabLibIdx) - 1)
            End If
        Else
            gTabNumIdx = Nothing
            gTabLibIdx = Nothing
        End If

        ' Rows are listed from the last slot down to slot 1. List row k therefore maps to slot
        ' UBound - k, which is how ValidationIndex finds it again.
        If gpxRao.VBCIndex.VbMenuSTypeIdx <> 1 And Not gTabNumIdx Is Nothing Then
            ListRep.SelectOnMove = False
            ListRep.Items.Clear()
            ListRep.ListeWidth = ListRep.Width
            ListRep.ItemToShow = -1

            For I = 1 To gTabLibIdx.Length - 1
                ListRep.Items.Add("N" + CStr(gTabNumIdx(gTabLibIdx.Length - I)) + " : " + CStr(gTabLibIdx(gTabLibIdx.Length - I)))
            Next

            ListRep.AdjustListe()

            ' All index pick lists are recorded as Contact; since the handlers treat Interv, Bien
            ' and Contact alike, each still routes to ValidationIndex.
            gTypeQuestion = E_TypeQuestion.Contact
            If gpxRao.VBCIndex.VbMenuSTypeIdx <> 2 And gpxRao.VBCIndex.VbMenuSTypeIdx <> 3 Then
                btQuitter.Visible = True
            End If

            ListRep.Focus()

            ' Subtype 3 always takes the first row. Subtypes 0 and 2 take it too when
            ' cbChoixDefaut or cb6sens is checked. In those cases the method returns right after
            ' validating, so the final event-code step below is skipped.
            If gpxRao.VBCIndex.VbMenuSTypeIdx = 3 OrElse ((gwNewRao.OngletModele1.cbChoixDefaut.Checked OrElse gwNewRao.OngletModele1.cb6sens.Checked) And (gpxRao.VBCIndex.VbMenuSTypeIdx = 0 OrElse gpxRao.VBCIndex.VbMenuSTypeIdx = 2)) Then
                ListRep.SelectedIndex = 0
                ValidationIndex()

                btQuitter.Visible = False
                Return
            Else
                If Not gAglaeBuffer Is Nothing Then
                    gAglaeBuffer.AglaeBufferToDoc(True, True, True)
                End If
                If gBufferActif <> 0 And gBufferFlag = 1 Then
                    BufferToDoc()
                    OuvrirBuffer(0)
                End If

                FenBufferHide()

                ' 3 marks a wait on an index question, as 2 does for menus and 4 for
                ' AfficherIndexAutre.
                gNewRaoDejaFaite = 3
                pnlQuestionRaoVisibleTrue()
                BoucleAttenteReponse()
                pnlQuestionRaoVisibleFalse()

            End If
        Else
            ListRep.Items.Clear()
            Question.ResetText()
        End If

        ' Unless the wait ended with code 9999, 7, 20 or 9, code 8 is returned; the same code is
        ' set by ValidationIndex and btQuitter.
        If gpxRao.VBCEvent.iGetEvtCode <> 9999 _
           And gpxRao.VBCEvent.iGetEvtCode <> 7 _
           And gpxRao.VBCEvent.iGetEvtCode <> 20 _
           And gpxRao.VBCEvent.iGetEvtCode <> 9 Then

            gpxRao.VBCEvent.iSetEvtCode(8)
        End If
    End Sub

    ''' <summary>
    ''' Asks the engine to reopen an already answered menu: it stores the target position, index
    ''' number, part and history position, clears gStrDocRtf and the recovery flag, then returns
    ''' event code 7. pLigneIndexRao may be Nothing, in which case the history position is left
    ''' unchanged.
    ''' </summary>
    Public Sub ModifierMenu(pNumPartie As Integer, pLigneIndexRao As LigneIndexRao, ByVal pNomMenu As String,
                            ByVal pPosMenu As Integer, ByVal pNumIdx As Integer)
        WriteTrace(String.Format("ModifierMenu : {0}-{1}", pNomMenu, pNumIdx))
        gNomMenu = pNomMenu
        gNumIdx = pNumIdx
        gpxRao.VBCIndex.VbPosMenu = pPosMenu
        gpxRao.VBCIndex.VbIdxNum = pNumIdx
        If pLigneIndexRao IsNot Nothing Then gpxRao.VBCIndex.VbPosHistMenuINDEXA = pLigneIndexRao.PosMenu
        gStrDocRtf = ""
        VBSetCheck()
        gNewRecupHasBeenMade = False
        gpxRao.VBCPartie.VbPartieSelectBon = pNumPartie
        gpxRao.VBCEvent.iSetEvtCode(7)
    End Sub

    ''' <summary>
    ''' Shows the current menu question and its replies. The choice is then made in this order: the
    ''' earlier answer during a recovery, the preselection model, the cb6sens history, the first
    ''' reply in cbChoixDefaut or cb6sens mode, or else the user's answer after
    ''' BoucleAttenteReponse. pForceModification = True ignores the earlier answer, so the user is
    ''' asked again.
    ''' </summary>
    Public Sub AfficherMenu(Optional ByVal pForceModification As Boolean = False)
        Dim l_posrep As Integer
        Dim I As Integer
        Dim lNomMenu As String
        Dim lNumIdx As Integer
        Dim l_MenuLib As String
        Dim l_MenuRep As String
        Dim lNumParPreselect As Integer
        Dim lIndexPreselect As Integer
        Dim lPartieEnCours As Integer

        pnlQuestionRaoVisibleFalse()

        gpxRao.VBCEvent.iSetEvtCode(0)
        VideMessage()
        ListRep.NoUpdate = 0 'News 08/04/2010
        ListRep.SelectOnMove = True
        gNewMenuSuivantInterface = False
        btQuitter.Visible = False


        btnPrecedent.Visible = True

        ' gNomMenu and gNumIdx are refreshed here; the flag and 6sens steps in ValidationMenu
        ' depend on them.
        ModCGetMenuNomIdx(lNomMenu, lNumIdx)
        gNomMenu = lNomMenu
        gNumIdx = lNumIdx

        lPartieEnCours = gpxRao.VBCPartie.VbPartieSelectBon
        WriteTrace(String.Format("AfficherMenu : {0}-{1}", lNomMenu, lNumIdx))

        lIndexPreselect = -1
        ' Preselection entries are looked up by the menu name wrapped in "$", e.g. "$M12$"; -1
        ' means no entry.
        If gTabMenuPreSelect IsNot Nothing Then
            lIndexPreselect = Array.IndexOf(Of String)(gTabMenuPreSelect, "$" & lNomMenu & "$")
        End If

        ModCGetMenuRep(l_MenuLib, l_MenuRep, gTabRepRao, gTabPosRepRao, gTabNumRepRao)
        gpxRao.VBCWhatToAff.VbLgString = 0

        pbFlag.Visible = True
        cbFlagRao.Visible = True
        ' The flag picture follows the stored flag: orange when flagged, green otherwise.
        If IsMenuFlag(lNomMenu, lNumIdx) Then
            cbFlagRao.Checked = True
            pbFlag.Image = My.Resources.petitDrapeauOrange
        Else
            cbFlagRao.Checked = False
            pbFlag.Image = My.Resources.petitDrapeauVert
        End If

        '27/03/2013 gestion info bulle
        l_MenuRep = MonsieurMadameXY(l_MenuRep, gNumIdx)
        ' Text after the first "~" becomes the tooltip. "Quel bien ?~Aide" shows "Quel bien ?"
        ' with tooltip "Aide". A "~" at position 0 is not treated as a separator and stays in the
        ' text.
        If l_MenuRep.IndexOf("~") > 0 Then
            Dim infobulle = l_MenuRep.Substring(l_MenuRep.IndexOf("~") + 1)
            Question.Text = l_MenuRep.Substring(0, l_MenuRep.Length - infobulle.Length - 1)
            ToolTip1.SetToolTip(Question, infobulle)
            ToolTip1.SetToolTip(PbInfoBulle, infobulle)
            PbInfoBulle.Visible = True
        Else
            Question.Text = l_MenuRep
            ToolTip1.SetToolTip(Question, "")
            ToolTip1.SetToolTip(PbInfoBulle, "")
            PbInfoBulle.Visible = False
        End If
        ' The reply list is placed directly under the question label and fills the rest of the
        ' panel, since the label height changes with the text.
        Dim location = ListRep.Location
        location.Y = Question.Location.Y + Question.Height
        ListRep.Location = location
        ListRep.Height = pnlQuestionRao.Height - Question.Height
        ListRep.Items.Clear()
        ListRep.ListeWidth = ListRep.Width

        l_posrep = 0
        ' Each reply is numbered from 1 and prefixed "O" when GetMenuRepClause reports clauses for
        ' its position, "N" when it has none, e.g. "O2 : Vente".
        For I = 0 To gTabRepRao.Length - 1
            gTabRepRao(I) = MonsieurMadameXY(gTabRepRao(I), gNumIdx)
            GetMenuRepClause(gpxRao, gTabPosRepRao(I))
            l_posrep = gpxRao.VBCClause.VbClauseNb
            If l_posrep > 0 Then
                ListRep.Items.Add("O" + CStr(I + 1) + " : " + gTabRepRao(I))
            Else
                ListRep.Items.Add("N" + CStr(I + 1) + " : " + gTabRepRao(I))
            End If
        Next

        ListRep.AdjustListe()

        ' VbLastRep <> -1 means the menu was answered before. That reply is marked and the menu
        ' highlighted in the drafting list; otherwise the first row is selected.
        If gpxRao.VBCWhatToAff.VbLastRep <> -1 And Not pForceModification Then
            ListRep.ItemToShow = gpxRao.VBCWhatToAff.VbLastRep
            laraoModif.SelectionnerMenu(l_MenuLib, lNumIdx)
        Else
            laraoModif.DeselectionnerMenu()
            ListRep.ItemToShow = -1
            ListRep.Select()
            ListRep.SetSelected(0, True)
            ListRep.SelectedIndex = 0
            ListRep.LastItem = 1
        End If

        If gBufferActif = 1 And gBufferFlag = 1 Then

            BufferToDoc()
            OuvrirBuffer(0)

        End If

        ' During a recovery (gNewRecupHasBeenMade) the earlier reply is replayed at once without
        ' asking.
        If gNewRecupHasBeenMade And ListRep.ItemToShow > -1 Then
            ListRep.SelectedIndex = ListRep.ItemToShow
            ValidationMenu()
        Else
            ' Only unanswered menus use preselection. Any failure while parsing the entry is
            ' ignored, and the method falls through to the cb6sens and default-choice steps.
            If (gwNewRao.OngletModele1.cbPreselectionPelvimex.Checked Or gwNewRao.OngletModele1.cbPreselectionEtude.Checked) And ListRep.ItemToShow = -1 Then
                'News 01/06/2009
                Try
                    If lIndexPreselect >= 0 Then
                        ' "RN=-1" means this menu has no preselected reply. Otherwise the number
                        ' after "RN=" is a reply number. With "RN=12" and gTabNumRepRao {5, 12,
                        ' 20}, row 1 is validated.
                        If gTabPreSelect(lIndexPreselect).IndexOf("RN=-1") < 0 Then
                            lNumParPreselect = gTabPreSelect(lIndexPreselect).IndexOf("RN=")
                            lNumParPreselect = CInt(gTabPreSelect(lIndexPreselect).Substring(lNumParPreselect + 3))
                            Dim lIndexNumParPreselect As Integer = Array.IndexOf(Of Integer)(gTabNumRepRao, lNumParPreselect)
                            If lIndexNumParPreselect >= 0 Then
                                ListRep.SelectedIndex = lIndexNumParPreselect
                                ValidationMenu()
                                Return
                            End If
                        End If
                    End If
                Catch exp As Exception

                End Try

            End If

            ' The stored cb6sens choice for this menu and index is matched by reply number. The
            ' flag is cleared so that an automatic choice is not flagged.
            If gwNewRao.OngletModele1.cb6sens.Checked And ListRep.ItemToShow = -1 Then
                Dim lNumParStat As Integer = GetChoix6emeSens(l_MenuLib, CStr(lNumIdx), gTabNumRepRao)

                If lNumParStat <> -1 Then
                    Dim lNumParToFind As Integer = lNumParStat
                    Dim lIndexNumParPreselect As Integer = Array.IndexOf(Of Integer)(gTabNumRepRao, lNumParToFind)
                    If lIndexNumParPreselect >= 0 Then
                        ListRep.SelectedIndex = lIndexNumParPreselect
                        cbFlagRao.Checked = False
                        ValidationMenu()
                        Return
                    End If
                End If

            End If

            ' Default choice: row 0 is validated. The else branch is the only path that waits for
            ' the user.
            If (gwNewRao.OngletModele1.cbChoixDefaut.Checked Or gwNewRao.OngletModele1.cb6sens.Checked) And ListRep.ItemToShow = -1 Then
                ListRep.SelectedIndex = 0
                ValidationMenu()
            Else
                If Not gAglaeBuffer Is Nothing Then
                    gAglaeBuffer.AglaeBufferToDoc(True, True, True)
                End If
                ' Buffer mode 1 is flushed every time a menu is shown; mode 2 only before a wait
                ' for the user.
                If gBufferActif = 2 And gBufferFlag = 1 Then
                    BufferToDoc()
                    OuvrirBuffer(0)
                End If

                ' The part being drafted is expanded so that the current menu can be seen, and it
                ' is selected again after the list redraw.
                If Not ListeRaoModif.IsPartieDeveloppee(lPartieEnCours) Then
                    ListeRaoModif.DevelopperParties(lPartieEnCours)
                    ListeRaoModif.Rafficher()
                    laraoModif.SelectionnerMenu(l_MenuLib, lNumIdx)
                End If
                If ListRep.ItemToShow = -1 Then ListeRaoModif.ScrollToBottom()

                FenBufferHide()


                gTypeQuestion = E_TypeQuestion.Menu

                ListRep.Focus()

                gNewRaoDejaFaite = 2
                pnlQuestionRaoVisibleTrue()


                ' The follow-up window and its button are used only when the SuiteRao option file
                ' exists, and the window is refreshed only if it is showing.
                If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\SuiteRao.txt") Then

                    If gFenRestRao IsNot Nothing Then
                        If gFenRestRao.Visible = True Then
                            gFenRestRao.UpdateRestRao()
                        End If
                    End If

                    PbRestRao.Visible = True
                Else
                    PbRestRao.Visible = False
                End If


                BoucleAttenteReponse()
                pnlQuestionRaoVisibleFalse()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds an RTF document that shows the clauses of one reply. It starts from gStrDebClause,
    ''' adds the body of each clause and closes with "}". With no clauses it loads the
    ''' AucuneClause.rtf file instead. The clause table in gpxRao.VBCClause is freed in both cases.
    ''' </summary>
    Private Function GetRtfClause(ByVal aiPosRep As Integer) As String
        Dim lnbClause As Integer
        Dim I As Integer
        Dim lOffset As Integer
        Dim lTmpPtr As IntPtr
        Dim lTextClause As String
        Dim lFondClause As String

        Dim lPosDebClause, lPosFinClause As Integer
        Dim lTexteText As String
        Dim lPosRep As Integer

        Dim lDebSel As Integer

        GetMenuRepClause(gpxRao, aiPosRep)
        ' VbClauseNb - 1 is the last loop index, so a count of 0 gives -1 and takes the no-clause
        ' branch.
        lnbClause = gpxRao.VBCClause.VbClauseNb - 1
        If lnbClause >= 0 Then

            lOffset = 0

            lFondClause = gStrDebClause

            For I = 0 To lnbClause
                ' Clause strings are read one pointer at a time; each is copied and then freed.
                lTmpPtr = Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, lOffset)

                lTexteText = Marshal.PtrToStringAnsi(lTmpPtr)
                Marshal.FreeCoTaskMem(lTmpPtr)
                lOffset = lOffset + IntPtr.Size

                lTextClause = ModVB.GetRtfClause(lTexteText, lPosRep, 0, "", 0, "", True, True)

                ' When the RTF has no "ADDIN " field yet, variables are replaced first. The body
                ' then runs from after the first "\}}" that follows the field to the last "}".
                ' When the field is already there, the body runs from after "\}" up to the Sel
                ' bookmark end.
                lPosDebClause = lTextClause.IndexOf("ADDIN ")
                If lPosDebClause < 0 Then
                    lTextClause = ReplaceVarRtf(lTextClause, lTexteText, "@@@", NumIndexe, 0, 0, lPosRep, False, False, "")
                    lPosDebClause = lTextClause.IndexOf("ADDIN ")
                    lDebSel = lTextClause.IndexOf("\}}", lPosDebClause) + 3
                    lPosFinClause = lTextClause.LastIndexOf("}")
                Else
                    lDebSel = lTextClause.IndexOf("\}", lPosDebClause) + 2
                    lPosFinClause = lTextClause.LastIndexOf("{\*\bkmkend Sel}")
                End If

                ' Keeps only the body between the two offsets, dropping the clause's own RTF
                ' header and trailer so the pieces can be joined under one header.
                lTextClause = lTextClause.Substring(lDebSel, lPosFinClause - lDebSel)

                'S'il y a un index (variable) dans l'image pour montrer les documents joints
                lTextClause = ModRtf.RemoveVarRtf(lTextClause, "")

                lFondClause = lFondClause & lTextClause
            Next

            lFondClause = lFondClause + "}"

        Else

            ' The file is read as ASCII and passed through MoulRtf, which the clause branch does
            ' not do.
            Dim io_Reader As New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\AucuneClause.rtf", System.Text.Encoding.ASCII)

            lFondClause = io_Reader.ReadToEnd
            io_Reader.Close()
            lFondClause = MoulRtf(lFondClause)

        End If

        Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseTab)

        Return lFondClause
    End Function

    ''' <summary>
    ''' KeyValue 17 is the Control key. Holding it on a menu question ticks the flag, and
    ''' ListRep_KeyUp clears it when Control is released.
    ''' </summary>
    Private Sub ListRep_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListRep.KeyDown
        If Not gNewEnAttenteReponse Then
            Return
        End If

        If e.KeyValue = 17 Then
            If gTypeQuestion = E_TypeQuestion.Menu Then
                cbFlagRao.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click outside any row still runs the validation below, using the current selection.
    ''' </summary>
    Private Sub ListRep_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListRep.MouseUp
        Dim lIndex As Integer
        If Not gNewEnAttenteReponse Then
            Return
        End If

        lIndex = ListRep.IndexFromPoint(e.X, e.Y)
        ' The range check keeps only real row indexes; it rejects -1 and 65535.
        If lIndex >= 0 And lIndex < 65535 Then
            ListRep.SelectedIndex = lIndex
        End If

        Select Case gTypeQuestion
            Case E_TypeQuestion.Menu
                ' A click on a row's image toggles the clause preview instead of answering. It
                ' creates the window if none is open, closes it on a second click on the same
                ' reply, or shows another reply's clauses.
                If ListRep.ClickOnImage >= 0 Then

                    If gFenAffClause Is Nothing OrElse gFenAffClause.IsDisposed Then
                        gFenAffClause = New FenAffClause()
                        gFenAffClause.TexteClause = GetRtfClause(gTabPosRepRao(CInt(ListRep.ClickOnImage)))
                        gFenAffClause.Show()
                    Else
                        If gTabPosRepRao(CInt(ListRep.ClickOnImage)) = gLastShowClause Then
                            gFenAffClause.Close()
                        Else
                            gFenAffClause.TexteClause = GetRtfClause(gTabPosRepRao(CInt(ListRep.ClickOnImage)))
                        End If
                    End If

                    gLastShowClause = gTabPosRepRao(CInt(ListRep.ClickOnImage))
                Else
                    ValidationMenu()
                End If
            Case E_TypeQuestion.Autre
                ValidationIndexAutre()
            Case E_TypeQuestion.Interv, E_TypeQuestion.Bien, E_TypeQuestion.Contact
                ValidationIndex()
        End Select
    End Sub

    ''' <summary>
    ''' Enter validates the selection. Digits 1 to 9, on the main row or the numeric keypad, pick
    ''' and validate that row, and Ctrl flags it. PageDown and PageUp go to the next and previous
    ''' menu.
    ''' </summary>
    Private Sub ListRep_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListRep.KeyUp
        If Not gNewEnAttenteReponse Then
            Return
        End If

        If e.KeyValue = 13 Then
            Select Case gTypeQuestion
                Case E_TypeQuestion.Menu
                    ValidationMenu()
                Case E_TypeQuestion.Interv, E_TypeQuestion.Bien, E_TypeQuestion.Contact
                    ValidationIndex()
                Case E_TypeQuestion.Autre
                    ValidationIndexAutre()
            End Select
        ElseIf e.KeyCode >= Keys.D1 And e.KeyCode <= Keys.D9 Then '1 à 9
            ' Keys.D1 is 49, so "3" (KeyCode 51) selects row 2. The keypad branch does the same
            ' with NumPad1 = 97. Digits beyond the row count are ignored.
            Dim lindex As Integer = e.KeyCode - 49
            If ListRep.Items.Count > lindex Then
                If e.Control Then
                    cbFlagRao.Checked = True
                End If
                ListRep.SelectedItem = Me.ListRep.Items(lindex)
                Select Case gTypeQuestion
                    Case E_TypeQuestion.Menu
                        ValidationMenu()
                    Case E_TypeQuestion.Interv, E_TypeQuestion.Bien, E_TypeQuestion.Contact
                        ValidationIndex()
                    Case E_TypeQuestion.Autre
                        ValidationIndexAutre()
                End Select
            End If
        ElseIf e.KeyCode >= Keys.NumPad1 And e.KeyCode <= Keys.NumPad9 Then '1 à 9
            Dim lindex As Integer = e.KeyCode - 97
            If ListRep.Items.Count > lindex Then
                If e.Control Then
                    cbFlagRao.Checked = True
                End If
                ListRep.SelectedItem = Me.ListRep.Items(lindex)
                Select Case gTypeQuestion
                    Case E_TypeQuestion.Menu
                        ValidationMenu()
                    Case E_TypeQuestion.Interv, E_TypeQuestion.Bien, E_TypeQuestion.Contact
                        ValidationIndex()
                    Case E_TypeQuestion.Autre
                        ValidationIndexAutre()
                End Select
            End If
        ElseIf e.KeyCode = Keys.ControlKey Then
            ' Releasing Control clears the flag ticked in ListRep_KeyDown. A digit pressed while
            ' Control is held is validated before this runs, so its flag still counts.
            cbFlagRao.Checked = False
        ElseIf e.KeyCode = Keys.PageDown Then
            ' PageDown and PageUp act on any question type, but RaoPrecedent only acts on menu
            ' questions.
            RaoSuivant()
        ElseIf e.KeyCode = Keys.PageUp Then
            RaoPrecedent()
        End If
    End Sub

    ''' <summary>
    ''' Moves on without changing the answer. If the menu was already answered, it saves the flag
    ''' state, calls TesterUntilNextMenu and returns code 9. Otherwise it flags the question and
    ''' validates its first row, so that it can be reviewed later.
    ''' </summary>
    Public Sub RaoSuivant()
        WriteTrace("RaoSuivant")
        WriteTrace("ItemToShow : " & ListRep.ItemToShow)
        If ListRep.ItemToShow >= 0 Then
            If cbFlagRao.Checked Then
                AjouterFlagRao(gNomMenu, gNumIdx)
                laraoModif.MenuSelection.Flag = True
            Else
                If IsMenuFlag(gNomMenu, gNumIdx) Then
                    SupprimerFlagRao(gNomMenu, gNumIdx)
                    laraoModif.MenuSelection.Flag = False
                End If
            End If
            TesterUntilNextMenu(gpxRao)
            gpxRao.VBCEvent.iSetEvtCode(9)

            gNewMenuSuivantRao = True
            gNewMenuSuivantInterface = True
        Else
            ' The first row is picked and flagged, so ValidationMenu records the flag along with
            ' the choice.
            cbFlagRao.Checked = True
            ListRep.SelectedItem = Me.ListRep.Items(0)
            Select Case gTypeQuestion
                Case E_TypeQuestion.Menu
                    ValidationMenu()
                Case E_TypeQuestion.Interv, E_TypeQuestion.Bien, E_TypeQuestion.Contact
                    ValidationIndex()
                Case E_TypeQuestion.Autre
                    ValidationIndexAutre()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Code 2 is returned only for menu questions; index questions ignore it.
    ''' </summary>
    Public Sub RaoPrecedent()
        If gTypeQuestion = E_TypeQuestion.Menu Then
            WriteTrace("RaoPrecedent")
            gpxRao.VBCEvent.iSetEvtCode(2)
        End If
    End Sub

    ''' <summary>
    ''' Gets the next free index number from the engine, makes it NumIndexe and returns code 8.
    ''' </summary>
    Public Sub ValidationIndexAutre()

        GetNextNumIdx(gpxRao)
        NumIndexe = gpxRao.VBCIndex.VbIdxNum
        gpxRao.VBCEvent.iSetEvtCode(8)
        ListRep.Items.Clear()
        Question.ResetText()
    End Sub

    ''' <summary>
    ''' Takes the selected index and removes it from the arrays, so that the next AfficherIndex for
    ''' the same question offers only what is left. It does nothing if no row is selected.
    ''' </summary>
    Public Sub ValidationIndex()
        Dim lIndexSelect, I, Lg As Integer

        ' Pending window messages are processed before the selection is read.
        System.Windows.Forms.Application.DoEvents()

        If ListRep.SelectedIndices.Count > 0 Then

            lIndexSelect = ListRep.SelectedIndices(0)

            ListRep.Items.RemoveAt(lIndexSelect)

            Lg = UBound(gTabNumIdx)

            ' Row k maps to slot Lg - k. With {0, 3, 7, 12} shown as N12, N7, N3, picking row 1
            ' takes slot 2 (7).
            NumIndexe = gTabNumIdx(Lg - lIndexSelect)

            ' Later slots are shifted down over the chosen one and the last slot is cut off: {0,
            ' 3, 7, 12} becomes {0, 3, 12}. With Lg = 1 only the cut happens, leaving {0}, which
            ' AfficherIndex then clears.
            If Lg > 1 Then
                For I = Lg - lIndexSelect To Lg - 1
                    gTabNumIdx(I) = gTabNumIdx(I + 1)
                    gTabLibIdx(I) = gTabLibIdx(I + 1)
                Next
            End If

            ' Subtypes 2 and 3 take one index per question, so the remaining entries are dropped.
            If gpxRao.VBCIndex.VbMenuSTypeIdx = 2 Or gpxRao.VBCIndex.VbMenuSTypeIdx = 3 Then
                gTabNumIdx = Nothing
                gTabLibIdx = Nothing
            Else
                ReDim Preserve gTabNumIdx(Lg - 1)
                ReDim Preserve gTabLibIdx(Lg - 1)
            End If

            gpxRao.VBCEvent.iSetEvtCode(8)


            ListRep.Items.Clear()
            Question.ResetText()
        End If
    End Sub

    ''' <summary>
    ''' Returns the selected reply to the engine: the row as return value and event code 1. It also
    ''' records VbLastRep, stores the cb6sens choice and syncs the flag. Picking the same reply
    ''' again is treated as "next" (code 9). Picking a different reply for a menu answered before
    ''' deletes everything drafted from that menu onward, so the engine can redraft it.
    ''' </summary>
    Public Sub ValidationMenu()
        Dim lLgRep As Integer

        If ListRep.SelectedIndices.Count > 0 Then

            lLgRep = ListRep.SelectedIndices(0)

            ' VbLastRep stores the reply's position, not its row; AfficherMenu uses it to mark the
            ' earlier answer.
            gpxRao.VBCWhatToAff.VbLastRep = gTabPosRepRao(lLgRep)
            gpxRao.VBCEvent.iSetEvtRet(lLgRep)
            gpxRao.VBCEvent.iSetEvtCode(1)

            RemoveTabMenuIdxImport(gNomMenu, gNumIdx)

            If gFenAffClause IsNot Nothing AndAlso Not gFenAffClause.IsDisposed Then
                gFenAffClause.Close()
            End If

            If gwNewRao.OngletModele1.cb6sens.Checked Then
                AjouterChoix6emeSens(gNomMenu, CStr(gNumIdx), gTabNumRepRao(lLgRep))
            End If

            ' An existing flag is not added twice. Unchecking removes it even if none exists.
            If cbFlagRao.Checked And Not IsMenuFlag(gNomMenu, gNumIdx) Then
                AjouterFlagRao(gNomMenu, gNumIdx)
            ElseIf Not cbFlagRao.Checked Then
                SupprimerFlagRao(gNomMenu, gNumIdx)
            End If

            ' When the earlier reply is re-chosen outside a recovery, nothing changes. The flag is
            ' dropped, the highlight cleared, and code 9 makes the engine move on as RaoSuivant
            ' does.
            If ListRep.ItemToShow > -1 Then
                If lLgRep = ListRep.ItemToShow And Not gNewRecupHasBeenMade Then
                    If laraoModif.MenuSelection IsNot Nothing Then
                        laraoModif.MenuSelection.Flag = False
                        laraoModif.DeselectionnerMenu()
                    End If
                    SupprimerFlagRao(gNomMenu, gNumIdx)
                    gNewMenuSuivantRao = True
                    gNewMenuSuivantInterface = True
                    gpxRao.VBCEvent.iSetEvtCode(9)
                End If
            End If

            ' Code still 1 here means a new or changed answer. If the menu had an earlier answer,
            ' the buffer is written to the document and deactivated first, then the list is cut
            ' from this menu on, and the current menu and index arrays are reset.
            If gpxRao.VBCEvent.iGetEvtCode = 1 Then
                If gNomMenu <> "" Then
                    If ListRep.ItemToShow > -1 Then
                        'News 27/08/2008
                        If Not gAglaeBuffer Is Nothing Then
                            gAglaeBuffer.AglaeBufferToDoc(True, True, True)
                        End If
                        If gBufferActif <> 0 Then
                            BufferToDoc()
                            DesactiverBuffer()
                        End If
                        ListeRaoModif.SupprimerMenuAPartirDe(gNomMenu, CStr(gNumIdx))
                        gNomMenu = ""
                        gNumIdx = 0
                        gTabNumIdx = Nothing
                        gTabLibIdx = Nothing
                    End If
                End If
            End If

            ListRep.Items.Clear()
            Question.ResetText()
        End If
    End Sub

    Private Sub OngletRaoModif_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' The question label is redrawn after a resize, since its layout depends on its width.
    ''' </summary>
    Private Sub MenuRao_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Question.Invalidate()
    End Sub

    ''' <summary>
    ''' Leaving the index list requires at least one index to exist. Then code 8 is returned and the
    ''' remaining choices are dropped.
    ''' </summary>
    Private Sub btQuitter_Click(sender As Object, e As EventArgs) Handles btQuitter.Click
        GetNbIdx(gpxRao)
        If gpxRao.VBCIndex.VbNbIdx < 1 Then
            MsgBox("Vous devez saisir au moins un index!", MsgBoxStyle.OkOnly, "Rédaction interactive")
        Else
            gpxRao.VBCEvent.iSetEvtCode(8)

            NumIndexe = 0
            gTabNumIdx = Nothing
            gTabLibIdx = Nothing
        End If
    End Sub

    Private Sub OngletRaoModif_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

    End Sub

    ''' <summary>
    ''' 0 shows everything, 1 hides automatic menus, and 2 shows only flagged menus; any other index
    ''' leaves the filters unchanged but still redraws the list.
    ''' </summary>
    Private Sub cbAffichage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbAffichage.SelectedIndexChanged
        Select Case cbAffichage.SelectedIndex
            Case 0
                laraoModif.AfficherQueFlag = False
                laraoModif.MasquerMenusAuto = False

            Case 1
                laraoModif.AfficherQueFlag = False
                laraoModif.MasquerMenusAuto = True

            Case 2
                laraoModif.AfficherQueFlag = True
                laraoModif.MasquerMenusAuto = False


        End Select

        laraoModif.Rafficher()
    End Sub

    Public Sub Rechercher(pTexte As String)
        laraoModif.Rechercher(pTexte)
    End Sub

    ''' <summary>
    ''' After all parts are collapsed, the last part is kept open, since that is where drafting goes
    ''' on.
    ''' </summary>
    Private Sub pbReduireParties_Click(sender As Object, e As EventArgs) Handles pbReduireParties.Click
        laraoModif.ReduireParties()
        DirectCast(laraoModif.ListeParties(laraoModif.ListeParties.Count - 1), LignePartieRao).IsMasquee = False
        laraoModif.Rafficher()
    End Sub

    Private Sub pbDevelopperParties_Click(sender As Object, e As EventArgs) Handles pbDevelopperParties.Click
        laraoModif.DevelopperParties()
        laraoModif.Rafficher()
    End Sub

    ''' <summary>
    ''' Finds the first list line for a menu name and index number, whether it sits directly in a
    ''' part or inside an index line. Returns Nothing when none matches.
    ''' </summary>
    Public Function ChercherMenu(ByVal lNomMenu As String, ByVal lIndex As Integer) As LigneRao
        For Each partie As LignePartieRao In laraoModif.ListeParties
            For Each ligne As ILigneRao In partie.ListeMenus
                If TypeOf ligne Is LigneRao Then
                    Dim ligneM As LigneRao = ligne
                    If ligneM.NomMenu = lNomMenu AndAlso
                        ligneM.NumIdx = lIndex Then
                        Return ligneM
                    End If
                ElseIf TypeOf ligne Is LigneIndexRao Then
                    Dim ligneI As LigneIndexRao = ligne
                    ' pour un menu dans un index, on boucle sur tous les menus de la ligne pour vérifier
                    For Each ligneM As LigneRao In ligneI.ListeMenus
                        If ligneM.NomMenu = lNomMenu AndAlso
                        ligneM.NumIdx = lIndex Then
                            Return ligneM
                        End If
                    Next
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens a menu for modification. Automatic menus are only selected, and only when everything
    ''' is displayed (filter 0). When the menu is not found or cannot be opened directly, a nearby
    ''' non-automatic menu is searched for in the insertion table. Returns False and shows a message
    ''' when neither works.
    ''' </summary>
    Public Function AllerAuMenuModif(ByVal lNomMenu As String, ByVal lIndex As Integer) As Boolean
        laraoModif.DeselectionnerMenu()
        Dim lMenu As LigneRao = ChercherMenu(lNomMenu, lIndex)
        If lMenu IsNot Nothing Then
            ' An automatic menu under filter 1 or 2 falls through to the insertion-table search,
            ' as does a menu that is not found.
            If lMenu.IsAuto And cbAffichage.SelectedIndex = 0 Then
                laraoModif.SelectionnerMenu(lMenu)
                Return True
            ElseIf Not lMenu.IsAuto Then
                ModifierMenu(lMenu.PartieParent.NumPartie, lMenu.IndexParent, lMenu.NomMenu, lMenu.PosMenu, lMenu.NumIdx)
                Return True
            End If
        End If

        ' on cherche les menus dans le tableau d'insertion
        ' les menus sont listés par ligne, et par index parent
        Try
            Dim lNumTab As Integer
            Dim lNomMenuTab As String
            Dim lNumIdxMenuTab As Integer
            Dim lIndexDepart As Integer
            Dim lIndexListe As Integer
            Dim lPartieEnCours As Integer

            Dim lLigneMenuTab As LigneRao
            Dim lPtrMot As IntPtr

            ' The menu name goes to GetNumPartieOfMenu as ANSI task memory and is freed right
            ' after the call.
            lPtrMot = Marshal.StringToCoTaskMemAnsi(lNomMenu)
            lPartieEnCours = GetNumPartieOfMenu(gpxRao, lPtrMot)
            Marshal.FreeCoTaskMem(lPtrMot)

            ' Entries look like "name-index-…". The trailing "-" keeps "M1-2-" from matching
            ' "M1-20-". If nothing matches, lIndexDepart stays 0, the read at -1 throws, and the
            ' catch leads to the message below.
            For lIndexListe = 1 To gTabInsertNomClause.Length - 1
                If gTabInsertNomClause(lIndexListe).IndexOf(lNomMenu & "-" & lIndex & "-") = 0 Then
                    lIndexDepart = lIndexListe
                    Exit For
                End If
            Next

            ' Neighbours are walked backward first, then forward. Each walk stops at the first
            ' line not found or belonging to another index or part, and the first non-automatic
            ' menu found is opened.
            lNumTab = lIndexDepart - 1
            lNomMenuTab = gTabInsertNomClause(lNumTab).Split("-"c)(0)
            lNumIdxMenuTab = CInt(gTabInsertNomClause(lNumTab).Split("-"c)(1))
            lLigneMenuTab = ChercherMenu(lNomMenuTab, lNumIdxMenuTab)
            While lLigneMenuTab IsNot Nothing AndAlso lLigneMenuTab.NumIdx = lIndex AndAlso lLigneMenuTab.PartieParent.NumPartie = lPartieEnCours
                If Not lLigneMenuTab.IsAuto Then
                    ModifierMenu(lLigneMenuTab.PartieParent.NumPartie, lLigneMenuTab.IndexParent,
                                lLigneMenuTab.NomMenu, lLigneMenuTab.PosMenu, lLigneMenuTab.NumIdx)
                    Return True
                End If
                lNumTab = lNumTab - 1
                If lNumTab < 0 Then
                    Exit While
                End If
                lNomMenuTab = gTabInsertNomClause(lNumTab).Split("-"c)(0)
                lNumIdxMenuTab = CInt(gTabInsertNomClause(lNumTab).Split("-"c)(1))
                lLigneMenuTab = ChercherMenu(lNomMenuTab, lNumIdxMenuTab)
            End While

            ' Past the end of the table this read throws. The catch then ends the search with the
            ' message below.
            lNumTab = lIndexDepart + 1
            lNomMenuTab = gTabInsertNomClause(lNumTab).Split("-"c)(0)
            lNumIdxMenuTab = CInt(gTabInsertNomClause(lNumTab).Split("-"c)(1))
            lLigneMenuTab = ChercherMenu(lNomMenuTab, lNumIdxMenuTab)
            While lLigneMenuTab IsNot Nothing AndAlso lLigneMenuTab.NumIdx = lIndex AndAlso lLigneMenuTab.PartieParent.NumPartie = lPartieEnCours
                If Not lLigneMenuTab.IsAuto Then
                    ModifierMenu(lLigneMenuTab.PartieParent.NumPartie, lLigneMenuTab.IndexParent,
                                lLigneMenuTab.NomMenu, lLigneMenuTab.PosMenu, lLigneMenuTab.NumIdx)
                    Return True
                End If
                lNumTab = lNumTab + 1
                If lNumTab >= gTabInsertNomClause.Length Then
                    Exit While
                End If
                lNomMenuTab = gTabInsertNomClause(lNumTab).Split("-"c)(0)
                lNumIdxMenuTab = CInt(gTabInsertNomClause(lNumTab).Split("-"c)(1))
                lLigneMenuTab = ChercherMenu(lNomMenuTab, lNumIdxMenuTab)
            End While

        Catch ex As Exception
            WriteTrace("ECHEC AlleAuMenuVisu : " & ex.Message)
        End Try

        laraoModif.DeselectionnerMenu()
        MsgRao.ShowOk("Cette clause est descendue par un menu automatique dépendant de plusieurs choix.")
        Return False

    End Function

    Public Sub Effacer()
        laraoModif.ClearListe()
    End Sub

    Private Sub btnSauvegarder_Click(sender As Object, e As EventArgs) Handles btnSauvegarder.Click
        gwNewRao.Sauvegarder()
    End Sub

    ''' <summary>
    ''' The view menu opens on hover as well as on click; btnMenuRi does the same.
    ''' </summary>
    Private Sub btnVueRao_Click(sender As Object, e As EventArgs) Handles btnVueRao.Click, btnVueRao.MouseHover
        gwNewRao.AfficherMenuVues(sender)
    End Sub

    Private Sub btnMenuCalcul_Click(sender As Object, e As EventArgs)
        gwNewRao.AfficherMenuCalcul()
    End Sub

    Private Sub btnMenuRi_Click(sender As Object, e As EventArgs) Handles btnMenuRi.Click, btnMenuRi.MouseHover
        gwNewRao.AfficherMenuRi()
    End Sub

    Private Sub btnPrecedent_Click(sender As Object, e As EventArgs) Handles btnPrecedent.Click
        If gNewEnAttenteReponse Then
            RaoPrecedent()
        End If
    End Sub

    Private Sub btnSuivant_Click(sender As Object, e As EventArgs) Handles btnSuivant.Click
        If gNewEnAttenteReponse Then
            RaoSuivant()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the flag checkbox and keeps the picture in step (orange flagged, green not).
    ''' </summary>
    Private Sub pbFlag_Click(sender As Object, e As EventArgs) Handles pbFlag.Click
        If cbFlagRao.Checked Then
            cbFlagRao.Checked = False
            pbFlag.Image = My.Resources.petitDrapeauVert
        Else
            cbFlagRao.Checked = True
            pbFlag.Image = My.Resources.petitDrapeauOrange
        End If
    End Sub

    Private Sub btnRedaction_Click(sender As Object, e As EventArgs) Handles btnRedaction.Click
        ' Forced start request: same event file and document name as Charger, with no
        ' gNewRaoDejaFaite check.
        SetFic("C:\Pelvimex\Authentic\exe\Evt\WordToRao.txt", "FORCEDEMARRAGERAO" + vbCrLf + gActe0Doc.Name)
    End Sub

    Private Sub pbBuffer_Click(sender As Object, e As EventArgs) Handles pbBuffer.Click
        If gFenBuffer IsNot Nothing Then
            ' 1 - x switches gFenBufferShow between 0 and 1; 0 hides the buffer window.
            gFenBufferShow = 1 - gFenBufferShow
            If gFenBufferShow = 0 Then
                gFenBuffer.Hide()
            Else
                gFenBuffer.Show()
            End If
        End If
    End Sub

    Private Sub pbClauseSuppr_Click(sender As Object, e As EventArgs) Handles pbClauseSuppr.Click
        ' The window is created once and placed 20 pixels from the right and 55 from the bottom of
        ' the screen containing point (0, 0). Later clicks show or hide it.
        If gNewFenClausesSuppr Is Nothing Then
            gNewFenClausesSuppr = New FenClausesSuppr
            Dim lRect As Rectangle
            lRect = Screen.GetBounds(New Point(0, 0))
            gNewFenClausesSuppr.Left = lRect.Width - gNewFenClausesSuppr.Width - 20
            gNewFenClausesSuppr.Top = lRect.Height - gNewFenClausesSuppr.Height - 55
        End If

        If gNewFenClausesSuppr.Visible = False Then
            gNewFenClausesSuppr.Show()
        Else
            gNewFenClausesSuppr.Hide()
        End If


    End Sub

    ''' <summary>
    ''' Clicking a line in the drafting list moves to that menu and index in the document.
    ''' </summary>
    Private Sub laraoModif_onLigneRaoClick(sender As Object, e As EventArgs) Handles laraoModif.onLigneRaoClick
        Dim l As LigneRao = DirectCast(sender, LigneRao)
        GotoInDoc(l.NomMenu, l.NumIdx)
    End Sub

    ''' <summary>
    ''' The follow-up window is docked under the main window. Showing it makes the main window 350
    ''' pixels shorter and hiding it gives them back, so each show must be matched by a hide to keep
    ''' the height. The window is 355 high and starts 8 pixels above the main window's new bottom
    ''' edge.
    ''' </summary>
    Private Sub PbRestRao_Click(sender As System.Object, e As System.EventArgs) Handles PbRestRao.Click
        If gFenRestRao Is Nothing Then
            gFenRestRao = New FenRestRao()
            gwNewRao.Height = gwNewRao.Height - 350
            gFenRestRao.Left = gwNewRao.Left + 3
            gFenRestRao.Width = gwNewRao.Width - 4
            gFenRestRao.Top = gwNewRao.Top + gwNewRao.Height - 8
            gFenRestRao.Height = 355
            PbRestRao.BackgroundImage = My.Resources.RaoPuceHaut
            gFenRestRao.Show()
        Else
            If gFenRestRao.Visible Then
                PbRestRao.BackgroundImage = My.Resources.RaoPuceBas
                gFenRestRao.Hide()
                gwNewRao.Height = gwNewRao.Height + 350
            Else
                gwNewRao.Height = gwNewRao.Height - 350
                gFenRestRao.UpdateRestRao()
                PbRestRao.BackgroundImage = My.Resources.RaoPuceHaut
                gFenRestRao.Show()
            End If
        End If

    End Sub

    Private Sub BtnMemo_Click(sender As System.Object, e As System.EventArgs) Handles BtnMemo.Click

        MemoStart()

    End Sub

    ''' <summary>
    ''' For the info-bubble picture and NewRaoLabel controls, the tooltip becomes four times
    ''' narrower and four times taller, so 400×20 turns into 100×80.
    ''' </summary>
    Private Sub ToolTip1_Popup(sender As System.Object, e As System.Windows.Forms.PopupEventArgs) Handles ToolTip1.Popup
        Dim i As Integer = 0
        If e.AssociatedControl.GetType Is GetType(PictureBox) Then
            Dim GHB As PictureBox = DirectCast(e.AssociatedControl, PictureBox)
            If GHB.Name = "PbInfoBulle" Then
                i = 1
            End If
        End If
        If e.AssociatedControl.GetType Is GetType(NewRaoLabel) Then
            i = 1
        End If
        If i <> 0 Then
            e.ToolTipSize = New Size(e.ToolTipSize.Width \ 4, e.ToolTipSize.Height * 4)
        End If
    End Sub
End Class
