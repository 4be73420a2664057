' A tab that shows the parts and menu lines held by larao, with controls to filter, collapse,
' expand and search them, and that maps between those lines and the document. Charger sets button
' visibility and the display mode while the global gChargementEnCours flag is raised, which keeps
' the combo's change handler from redisplaying during setup. AllerAuMenuVisu finds a line through
' ChercherMenu, falls back to neighbouring entries of gTabInsertNomClause in the same part, and
' otherwise tells the user why nothing was selected. Clicking a line goes the other way through
' GotoInDoc, and most buttons hand off to gwNewRao.
Imports System.IO
Imports Authentic.Outils
Imports Common.Logging

Public Class OngletRaoVisu

    Private Shared log As ILog = LogManager.GetLogger(GetType(OngletRaoVisu))

    ''' <summary>
    ''' If set, this line is deselected at the start of each AllerAuMenuVisu call, before the new
    ''' lookup.
    ''' </summary>
    Private cMenuSurligne As LigneRao

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

    End Sub

    Public Sub Charger()

        ' Raised so that setting cbAffichage.SelectedIndex below does not run Rafficher in the
        ' change handler; lowered again at the end.
        gChargementEnCours = True

        If gIsAuthenticDoc = 0 Then
            btnRedaction.Visible = False
        Else
            btnRedaction.Visible = True
        End If


        ' The memo button is shown only when this file exists. When a visible button has to be
        ' hidden, the five neighbouring controls move 24 pixels right to fill the gap; the Visible
        ' test makes the shift happen once, so repeated Charger calls do not keep moving them.
        If File.Exists("C:\Pelvimex\Authentic\Options\Memo.txt") Then
            gwNewRao.OngletRaoVisu1.BtnMemo.Visible = True
        Else
            If gwNewRao.OngletRaoVisu1.BtnMemo.Visible = True Then
                gwNewRao.OngletRaoVisu1.BtnMemo.Visible = False
                gwNewRao.OngletRaoVisu1.pbDevelopperParties.Left = gwNewRao.OngletRaoVisu1.pbDevelopperParties.Left + 24
                gwNewRao.OngletRaoVisu1.pbReduireParties.Left = gwNewRao.OngletRaoVisu1.pbReduireParties.Left + 24
                gwNewRao.OngletRaoVisu1.btnRedaction.Left = gwNewRao.OngletRaoVisu1.btnRedaction.Left + 24
                gwNewRao.OngletRaoVisu1.btnVueRao.Left = gwNewRao.OngletRaoVisu1.btnVueRao.Left + 24
                gwNewRao.OngletRaoVisu1.btnMenuRi.Left = gwNewRao.OngletRaoVisu1.btnMenuRi.Left + 24
            End If

        End If


        Dim selmodif As Integer = 0

        ' selmodif is 1 only when the combo had no selection yet, i.e. on first load; the mode is
        ' then forced to 1 (auto menus hidden).
        If cbAffichage.SelectedIndex = -1 Then selmodif = 1
        cbAffichage.SelectedIndex = 1

        ' Or does not short-circuit, so InitialiserVisuRao runs on every call; the switch to the
        ' modelling tab happens only on first load, when it returns 0 or a full import is flagged.
        If (larao.InitialiserVisuRao() = 0 Or gFullImport = 1) And selmodif = 1 Then
            gwNewRao.btnOngletModelisation.Selectionner(True)
        End If

        gChargementEnCours = False

    End Sub

    Public Sub Effacer()

        larao.ClearListe()

    End Sub

    Public Sub Rechercher(pTexte As String)

        larao.Rechercher(pTexte)

    End Sub

    Private Sub cbAffichage_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbAffichage.SelectedIndexChanged

        If Not gChargementEnCours Then

            ' Index 0 shows every line, 1 hides automatic menus, and 2 shows only flagged lines;
            ' any other index keeps the current flags but still redisplays.
            Select Case cbAffichage.SelectedIndex
                Case 0
                    larao.AfficherQueFlag = False
                    larao.MasquerMenusAuto = False
                Case 1
                    larao.AfficherQueFlag = False
                    larao.MasquerMenusAuto = True
                Case 2
                    larao.AfficherQueFlag = True
                    larao.MasquerMenusAuto = False
            End Select

            larao.Rafficher()

        End If

    End Sub

    Private Sub pbReduireParties_Click(sender As System.Object, e As System.EventArgs) Handles pbReduireParties.Click
        ' Collapsing or expanding only changes state, so Rafficher is needed to refresh the list.
        larao.ReduireParties()
        larao.Rafficher()
    End Sub

    Private Sub pbDevelopperParties_Click(sender As System.Object, e As System.EventArgs) Handles pbDevelopperParties.Click
        larao.DevelopperParties()
        larao.Rafficher()
    End Sub

    ''' <summary>
    ''' Walks every part in order and returns the first line whose name and index both match,
    ''' looking one level into index lines; other line types are skipped and Nothing means no match.
    ''' </summary>
    Public Function ChercherMenu(ByVal lNomMenu As String, ByVal lIndex As Integer) As LigneRao
        For Each lPartieFrom As LignePartieRao In larao.ListeParties
            For Each lLigneFrom As ILigneRao In lPartieFrom.ListeMenus
                If TypeOf lLigneFrom Is LigneRao Then
                    Dim cLigneRao As LigneRao = DirectCast(lLigneFrom, LigneRao)
                    If cLigneRao.NomMenu = lNomMenu AndAlso cLigneRao.NumIdx = lIndex Then
                        Return cLigneRao
                    End If
                ElseIf TypeOf lLigneFrom Is LigneIndexRao Then
                    Dim cLigneIndexRao As LigneIndexRao = DirectCast(lLigneFrom, LigneIndexRao)
                    For Each cLigneFrom As LigneRao In cLigneIndexRao.ListeMenus
                        If cLigneFrom.NomMenu = lNomMenu AndAlso cLigneFrom.NumIdx = lIndex Then
                            Return cLigneFrom
                        End If
                    Next
                End If
            Next lLigneFrom
        Next lPartieFrom
        Return Nothing
    End Function

    Public Function AllerAuMenuVisu(ByVal lNomMenu As String, ByVal lIndex As Integer) As Boolean
        If cMenuSurligne IsNot Nothing Then
            cMenuSurligne.Deselectionner()
        End If
        Dim cMenu As LigneRao = ChercherMenu(lNomMenu, lIndex)
        If cMenu IsNot Nothing Then
            ' A direct match is selected unless it is automatic while automatic lines are hidden
            ' (any mode but 0); in that case the neighbour search below runs instead.
            If (cMenu.IsAuto And cbAffichage.SelectedIndex = 0) Or Not cMenu.IsAuto Then
                larao.SelectionnerMenu(cMenu)
                Return True
            End If
        End If
        Try
            ' The name is copied to ANSI unmanaged memory for GetNumPartieOfMenu and freed
            ' straight after.
            Dim typemenu As IntPtr = Runtime.InteropServices.Marshal.StringToCoTaskMemAnsi(lNomMenu)
            Dim lnumpartie As Integer = GetNumPartieOfMenu(gpxRao, typemenu)
            Runtime.InteropServices.Marshal.FreeCoTaskMem(typemenu)

            Dim lIndex2, lNum, lnummenuquais As Integer
            Dim lnomclauselinp As String
            Dim menuClausess As LigneRao

            ' Finds the first entry, from position 1, starting with "name-index-"; for menu "A"
            ' index 2 the prefix is "A-2-". With no match lIndex2 stays 0.
            For lNum = 1 To gTabInsertNomClause.Length - 1
                If gTabInsertNomClause(lNum).IndexOf(lNomMenu & "-" & lIndex & "-") = 0 Then
                    lIndex2 = lNum
                    Exit For
                End If
            Next
            ' Scans backwards from the entry before the match, parsing each entry's name and
            ' number. The scan continues while the menu exists, has the requested index and lies
            ' in the same part, and it selects the first one that is not automatic.
            lNum = lIndex2 - 1
            lnomclauselinp = gTabInsertNomClause(lNum).Split("-"c)(0)
            lnummenuquais = CInt(gTabInsertNomClause(lNum).Split("-"c)(1))
            menuClausess = ChercherMenu(lnomclauselinp, lnummenuquais)
            While menuClausess IsNot Nothing AndAlso menuClausess.NumIdx = lIndex AndAlso menuClausess.PartieParent.NumPartie = lnumpartie
                If Not menuClausess.IsAuto Then
                    larao.SelectionnerMenu(menuClausess)
                    Return True
                End If
                lNum = lNum - 1
                If lNum < 0 Then
                    Exit While
                End If
                lnomclauselinp = gTabInsertNomClause(lNum).Split("-"c)(0)
                lnummenuquais = CInt(gTabInsertNomClause(lNum).Split("-"c)(1))
                menuClausess = ChercherMenu(lnomclauselinp, lnummenuquais)
            End While
            ' If the backward scan found nothing, the same scan runs forwards from the entry after
            ' the match, stopping at the end of the array.
            lNum = lIndex2 + 1
            lnomclauselinp = gTabInsertNomClause(lNum).Split("-"c)(0)
            lnummenuquais = CInt(gTabInsertNomClause(lNum).Split("-"c)(1))
            menuClausess = ChercherMenu(lnomclauselinp, lnummenuquais)
            While menuClausess IsNot Nothing AndAlso menuClausess.NumIdx = lIndex AndAlso menuClausess.PartieParent.NumPartie = lnumpartie
                If Not menuClausess.IsAuto Then
                    larao.SelectionnerMenu(menuClausess)
                    Return True
                End If
                lNum = lNum + 1
                If lNum >= gTabInsertNomClause.Length Then
                    Exit While
                End If
                lnomclauselinp = gTabInsertNomClause(lNum).Split("-"c)(0)
                lnummenuquais = CInt(gTabInsertNomClause(lNum).Split("-"c)(1))
                menuClausess = ChercherMenu(lnomclauselinp, lnummenuquais)
            End While

        Catch ex As Exception
            ' Any exception in the search, such as a bad entry format, is only traced and falls
            ' through to the message below.
            WriteTrace("ECHEC AlleAuMenuVisu : " & ex.Message)
        End Try

        ' Reached when no selectable line was found: the current selection is cleared and a
        ' message explains that the clause comes from an automatic menu.
        larao.DeselectionnerMenu()
        Dim lMsgRao As New MsgRao
        lMsgRao.TextMsg = "Cette clause est descendue par un menu automatique dépendant de plusieurs choix."
        lMsgRao.AsBtAnnul = 0
        lMsgRao.AsBtNon = 0
        lMsgRao.ShowDialog()
        lMsgRao.Dispose()
        Return False
    End Function

    Private Sub btnSauvegarder_Click(sender As System.Object, e As System.EventArgs) Handles btnSauvegarder.Click
        gwNewRao.Sauvegarder()
    End Sub

    ''' <summary>
    ''' Hovering opens the views menu just as clicking does; the Ri button below behaves the same
    ''' way.
    ''' </summary>
    Private Sub btnVueRao_Click(sender As System.Object, e As System.EventArgs) Handles btnVueRao.Click, btnVueRao.MouseHover
        gwNewRao.AfficherMenuVues(sender)
    End Sub

    Private Sub btnMenuCalcul_Click(sender As System.Object, e As System.EventArgs)
        gwNewRao.AfficherMenuCalcul()
    End Sub

    Private Sub btnMenuRi_Click(sender As System.Object, e As System.EventArgs) Handles btnMenuRi.Click, btnMenuRi.MouseHover
        gwNewRao.AfficherMenuRi()
    End Sub

    Private Sub btnRedaction_Click(sender As System.Object, e As System.EventArgs) Handles btnRedaction.Click
        ' Hides this tab and loads the editing tab in its place.
        gwNewRao.OngletRaoVisu1.Visible = False
        gwNewRao.OngletRaoModif1.Visible = True
        gwNewRao.OngletRaoModif1.Charger(True)
    End Sub

    Private Sub larao_onLigneRaoClick(sender As Object, e As System.EventArgs) Handles larao.onLigneRaoClick
        ' The sender is the clicked line itself, and its name and index locate the matching place
        ' in the document.
        Dim cLigneRao As LigneRao = CType(sender, LigneRao)
        GotoInDoc(cLigneRao.NomMenu, cLigneRao.NumIdx)
    End Sub

    Private Sub BtnMemo_Click(sender As Object, e As EventArgs) Handles BtnMemo.Click
        ' This button is visible only when the memo file was found in Charger.
        MemoStart()
    End Sub
End Class
