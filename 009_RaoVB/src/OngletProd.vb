''' <summary>
''' Manages a tab that lists open Word product documents as LigneProduit rows in laraoprod, and lets
''' the user print, print in black, save or close the checked rows in bulk. Each bulk action first
''' copies the checked rows into a temporary list, then selects each row in turn while acting on it.
''' Print and save then restore the row that was highlighted beforehand. The display combo decides
''' whether only the selected document or every document is shown. DebutGenererProduit and
''' FinGenererProduit must be called as a pair: they share cProduitEnCoursGeneration to flag the row
''' whose document is still being generated.
''' </summary>
Public Class OngletProd

    ''' <summary>
    ''' Holds the row added by DebutGenererProduit until FinGenererProduit resets it; Nothing when
    ''' no generation is pending.
    ''' </summary>
    Dim cProduitEnCoursGeneration As LigneProduit
    Private Shared Log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(OngletProd))

    Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

    Public Sub Charger()
        ' Index 0 means only the selected document is shown; if the index changes,
        ' cbAffichage_SelectedIndexChanged runs GererAffichage unless gChargementEnCours is set.
        cbAffichage.SelectedIndex = 0


    End Sub

    Public Sub Effacer()
        laraoprod.ClearListe()
    End Sub


    Private Sub btnImprimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimer.Click

        ' The checked rows are copied before any selection change, so the loops below work on a
        ' fixed set even as selection moves.
        Dim cListeProdCochesTempo As New ArrayList
        For Each lp As LigneProduit In laraoprod.ListeProduits
            If lp.IsCoche Then
                cListeProdCochesTempo.Add(lp)
            End If
        Next

        If cListeProdCochesTempo.Count = 0 Then
            MsgRao.ShowOk("Aucun produit sélectionné.")
            Exit Sub
        End If

        ' Saved so the highlight can be put back after the loop, whether the user printed or
        ' cancelled.
        Dim cProdEnSurbrillance As LigneProduit = laraoprod.ProduitSelection

        Dim wdDialog As Microsoft.Office.Interop.Word.Dialog
        ' Word's built-in print dialog is used only to collect settings; Display shows it without
        ' printing anything itself.
        wdDialog = gMonWord.Dialogs(Microsoft.Office.Interop.Word.WdWordDialog.wdDialogFilePrint)

        Dim lAnnulerImpression As Boolean = False
        ' Display returns -1 when the user confirms, and VB treats -1 as equal to True in this
        ' comparison; any other result counts as a cancel.
        Dim iChoixImpression = wdDialog.Display
        If iChoixImpression = True Then
            ' One set of dialog settings is read late-bound and applied to every checked document,
            ' so the user answers the dialog once for all of them.
            Dim vRange As String = wdDialog.range
            Dim vPages As String = wdDialog.pages
            Dim vNumCopies As String = wdDialog.numCopies
            For Each lp As LigneProduit In cListeProdCochesTempo
                laraoprod.SelectionnerProduit(lp)
                lp.MonDoc.PrintOut(Range:=vRange, Copies:=vNumCopies, Pages:=vPages)

            Next
        Else
            lAnnulerImpression = True
        End If

        ' Runs before the cancel exit, so the previous selection is restored in both branches.
        laraoprod.SelectionnerProduit(cProdEnSurbrillance)

        If lAnnulerImpression Then
            Exit Sub
        End If

        ' The count is the number of checked rows, not a count confirmed by Word; for example, 3
        ' rows give "3 documents imprimés.".
        If cListeProdCochesTempo.Count = 1 Then
            MsgRao.ShowOk(cListeProdCochesTempo.Count & " document imprimé.")
        Else
            MsgRao.ShowOk(cListeProdCochesTempo.Count & " documents imprimés.")
        End If

    End Sub


    ''' <summary>
    ''' Follows the same flow as btnImprimer_Click, except that each document is printed in black by
    ''' the Word macro ImprimerProdEnNoirParams.
    ''' </summary>
    Private Sub btnImprimerNB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimerNB.Click

        Dim cListeProdCochesTempo As New ArrayList
        For Each lp As LigneProduit In laraoprod.ListeProduits
            If lp.IsCoche Then
                cListeProdCochesTempo.Add(lp)
            End If
        Next

        If cListeProdCochesTempo.Count = 0 Then
            MsgRao.ShowOk("Aucun produit sélectionné.")
            Exit Sub
        End If

        Dim cProdEnSurbrillance As LigneProduit = laraoprod.ProduitSelection

        Dim wdDialog As Microsoft.Office.Interop.Word.Dialog
        wdDialog = gMonWord.Dialogs(Microsoft.Office.Interop.Word.WdWordDialog.wdDialogFilePrint)

        Dim lAnnulerImpression As Boolean = False
        Dim iChoixImpression = wdDialog.Display
        If iChoixImpression = True Then
            Dim vRange As String = wdDialog.range
            Dim vPages As String = wdDialog.pages
            Dim vNumCopies As String = wdDialog.numCopies

            Dim iPageImprimees As Integer = 0
            For Each lp As LigneProduit In cListeProdCochesTempo
                laraoprod.SelectionnerProduit(lp)
                ' The macro call passes only the dialog settings and no document, so which product
                ' it acts on is tied to the selection made on the line above.
                iPageImprimees = gMonWord.Run("ImprimerProdEnNoirParams", vRange, vPages, vNumCopies)
            Next
        Else
            lAnnulerImpression = True
        End If

        laraoprod.SelectionnerProduit(cProdEnSurbrillance)

        If lAnnulerImpression Then
            Exit Sub
        End If

        If cListeProdCochesTempo.Count = 1 Then
            MsgRao.ShowOk(cListeProdCochesTempo.Count & " document imprimé.")
        Else
            MsgRao.ShowOk(cListeProdCochesTempo.Count & " documents imprimés.")
        End If

    End Sub


    ''' <summary>
    ''' Closes the checked documents and removes their rows, optionally saving them first; other
    ''' rows are left open.
    ''' </summary>
    Private Sub btnFermer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFermer.Click
        Dim cListeProdCochesTempo As New ArrayList
        For Each lp As LigneProduit In laraoprod.ListeProduits
            If lp.IsCoche Then
                cListeProdCochesTempo.Add(lp)
            End If
        Next

        If cListeProdCochesTempo.Count = 0 Then
            MsgRao.ShowOk("Aucun produit sélectionné.")
            Exit Sub
        End If

        ' Cancel aborts before anything is saved or closed; Yes saves each checked document first;
        ' No closes them without saving.
        Dim iChoixFermeture = MsgRao.ShowOuiNonAnnuler("Voulez vous enregistrer les documents?")

        Dim cSauvegarder As Boolean = False
        If iChoixFermeture = MsgBoxResult.Cancel Then
            Exit Sub
        ElseIf iChoixFermeture = MsgBoxResult.Yes Then
            cSauvegarder = True
        ElseIf iChoixFermeture = MsgBoxResult.No Then
            cSauvegarder = False
        End If


        If cSauvegarder Then
            Dim cProdEnSurbrillance As LigneProduit = laraoprod.ProduitSelection

            For Each lp As LigneProduit In cListeProdCochesTempo
                laraoprod.SelectionnerProduit(lp)
                ' Each row is selected before SaveSProd is called with its document name and 0.
                If cSauvegarder Then ModSProd.SaveSProd(lp.NomDoc, 0)
            Next
            laraoprod.SelectionnerProduit(cProdEnSurbrillance)
        End If

        For Each lp As LigneProduit In cListeProdCochesTempo

            Dim lProdAFermer As LigneProduit = lp

            ' The Word macro WordStopCancelSave receives the document name and this process's id
            ' before the document is closed.
            gMonWord.Run("WordStopCancelSave", lProdAFermer.NomDoc, Process.GetCurrentProcess.Id)

            Dim DocTmp As Microsoft.Office.Interop.Word.Document = lProdAFermer.MonDoc

            ' Close(False) closes without Word's save prompt, so unsaved changes are kept only if
            ' the user answered Yes above.
            DocTmp.Close(False)

            ' The row is dropped both from the list and from the table in ModSProd, keeping the
            ' two in step.
            laraoprod.ListeProduits.Remove(lProdAFermer)
            ModSProd.RemoveProdFromTab(lProdAFermer.NomDoc)

        Next

        ' When no rows remain, the whole gwNewRao window is closed. Otherwise, if the selected
        ' product was one of the closed rows, the first remaining row is selected before the list
        ' is redrawn.
        If laraoprod.ListeProduits.Count = 0 Then
            gwNewRao.Close()
        Else
            If cListeProdCochesTempo.Contains(ModNewRao.ListeRaoProd.ProduitSelection) Then
                If ModNewRao.ListeRaoProd.ListeProduits.Count > 0 Then
                    ModNewRao.ListeRaoProd.SelectionnerProduit(ModNewRao.ListeRaoProd.ListeProduits.Item(0))
                End If
            End If
            laraoprod.RafficherProduits()
        End If

    End Sub

    ''' <summary>
    ''' Saves every checked document with the same select-each-then-restore pattern, then reports
    ''' the count with singular or plural wording.
    ''' </summary>
    Private Sub btnSauvegarder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSauvegarder.Click
        Dim cListeProdCochesTempo As New ArrayList
        For Each lp As LigneProduit In laraoprod.ListeProduits
            If lp.IsCoche Then
                cListeProdCochesTempo.Add(lp)
            End If
        Next

        If cListeProdCochesTempo.Count = 0 Then
            MsgRao.ShowOk("Aucun produit sélectionné.")
            Exit Sub
        End If

        Dim cProdEnSurbrillance As LigneProduit = laraoprod.ProduitSelection

        For Each lp As LigneProduit In cListeProdCochesTempo
            laraoprod.SelectionnerProduit(lp)
            ModSProd.SaveSProd(lp.NomDoc, 0)
        Next
        laraoprod.SelectionnerProduit(cProdEnSurbrillance)

        If cListeProdCochesTempo.Count = 1 Then
            MsgRao.ShowOk(cListeProdCochesTempo.Count & " document sauvegardé.")
        Else
            MsgRao.ShowOk(cListeProdCochesTempo.Count & " documents sauvegardés.")
        End If

    End Sub

    ''' <summary>
    ''' Handles MouseHover as well as Click, so the views menu opens when the button is only
    ''' hovered.
    ''' </summary>
    Private Sub btnVueRao_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVueRao.Click, btnVueRao.MouseHover
        gwNewRao.AfficherMenuVues(sender)
    End Sub

    Private Sub btnMenuCalcul_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        gwNewRao.AfficherMenuCalcul()
    End Sub

    ''' <summary>
    ''' Like btnVueRao_Click, this opens its menu on hover too.
    ''' </summary>
    Private Sub btnMenuRi_Click(sender As Object, e As EventArgs) Handles btnMenuRi.MouseHover, btnMenuRi.Click
        gwNewRao.AfficherProdMenuRi()
    End Sub

    ''' <summary>
    ''' Adds the document being generated to the list, marked as in generation until FinGenererProduit.
    ''' </summary>
    Public Sub DebutGenererProduit(pDoc As Microsoft.Office.Interop.Word.Document, pNomDoc As String, pDesignation As String)
        ' AjouterProduit returns the new row. A second call before FinGenererProduit replaces the
        ' tracked row, and only the newest one is reset later.
        cProduitEnCoursGeneration = laraoprod.AjouterProduit(pDoc, pNomDoc, pDesignation)
        cProduitEnCoursGeneration.Generation = True
    End Sub

    Public Sub FinGenererProduit()
        ' Has no effect when no generation is pending, so extra calls change nothing.
        If cProduitEnCoursGeneration IsNot Nothing Then
            cProduitEnCoursGeneration.Generation = False
            cProduitEnCoursGeneration = Nothing
        End If

    End Sub

    Private Sub cbAffichage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbAffichage.SelectedIndexChanged
        ' gChargementEnCours blocks the redraw while data is loading.
        If Not gChargementEnCours Then GererAffichage()
    End Sub

    Public Sub GererAffichage()

        ' Case 0 hides every document except the selected one; case 1 shows all. Both bring the
        ' selected document to the front, and any other index changes no visibility.
        Select Case cbAffichage.SelectedIndex
            Case 0
                For Each p As LigneProduit In laraoprod.ListeProduits
                    If laraoprod.ProduitSelection IsNot p Then
                        p.AfficherDoc = False
                    End If
                Next
                If laraoprod.ProduitSelection IsNot Nothing Then
                    laraoprod.ProduitSelection.AfficherDoc = True
                    MettreDocDevant(laraoprod.ProduitSelection.MonDoc)
                End If

            Case 1
                For Each p As LigneProduit In laraoprod.ListeProduits
                    p.AfficherDoc = True
                Next
                If laraoprod.ProduitSelection IsNot Nothing Then
                    MettreDocDevant(laraoprod.ProduitSelection.MonDoc)
                End If
        End Select
        ' Always ends by calling the view button handler on gwNewRao directly, with no sender, to
        ' refresh the view.
        ModMain.gwNewRao.btnVueRao1_Click(Nothing, New EventArgs)
    End Sub


    Private Sub cbToutSelectionner_CheckedChanged(sender As Object, e As EventArgs) Handles cbToutSelectionner.CheckedChanged
        For Each lp As LigneProduit In laraoprod.ListeProduits
            ' Setting cCocheManuelle along with the checkbox marks each row as checked by the
            ' user, for every row in the list.
            lp.cbCoche.Checked = cbToutSelectionner.Checked
            lp.cCocheManuelle = cbToutSelectionner.Checked
        Next
    End Sub

End Class
