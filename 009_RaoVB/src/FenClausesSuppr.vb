Imports Common.Logging
Imports DevExpress.XtraRichEdit

Public Class FenClausesSuppr

    Private Shared log As ILog = LogManager.GetLogger(GetType(FenClausesSuppr))
    ''' <summary>
    ''' Vertical offset within the panel's scrollable content where the next clause editor goes. It
    ''' grows by each editor's height plus 5 and is reset to 0 by ResetClauses.
    ''' </summary>
    Dim cPos As Integer = 0

    ''' <summary>
    ''' Editor whose selection changed most recently. btnDetails_Click copies from it, and
    ''' ResetClauses clears it.
    ''' </summary>
    Private cCurentRtb As RichEditControl
    ''' <summary>
    ''' Starts empty (upper bound -1) and gains one clause name for each editor that AjouterClause
    ''' adds.
    ''' </summary>
    Public cTabNomClause(-1) As String

    '*****************************************************************************************************
    '************************** REINITIALISE LA PANEL AVEC LES CLAUSES ***********************************

    Sub ResetClauses()
        ' The controls are copied into an array first so they can still be disposed after Clear
        ' removes them from the panel, because Clear alone does not dispose them.
        Dim lCtrls(pnlClauses.Controls.Count - 1) As Control
        pnlClauses.Controls.CopyTo(lCtrls, 0)
        pnlClauses.Controls.Clear()  ' remet à zéro le contenu du Panel
        For Each lCtrl As Control In lCtrls
            lCtrl.Dispose()
        Next
        ' Clearing this keeps btnDetails_Click from reading a disposed editor.
        cCurentRtb = Nothing
        cPos = 0
    End Sub

    '*****************************************************************************************************
    '************************** AFFICHE LE BOUTON ROUGE DES CLAUSES SUPPRIMEES ***************************

    Sub SowRedButton()
        ModMain.gwNewRao.OngletRaoModif1.pbClauseSuppr.Image = My.Resources.ClauseSuppr_rouge
    End Sub

    '*****************************************************************************************************
    '************************** AJOUTER UNE CLAUSE DANS LA FENETRE  **************************************

    Sub AjouterClause(aNomClause As String, pNomMenu As String, pIndex As Integer, lClauseActe As String)

        ' The editor and the red button are only added when the check returns exactly 1. Any other
        ' result leaves the panel, cPos and cTabNomClause unchanged.
        If ModClausesSuppr.CtrlMd5ClauseSuppr(aNomClause, lClauseActe, pNomMenu, pIndex) <> 1 Then
            ' Clause différente de l'original, donc modifiée
            Exit Sub
        End If
        ModNewRao.GNewFenClausesSuppr.SowRedButton()


        Dim lNewRtb As RichEditControl = New RichEditControl()

        lNewRtb.Document.DefaultCharacterProperties.FontName = "Times New Roman"
        lNewRtb.Document.DefaultCharacterProperties.FontSize = 12
        lNewRtb.Document.DefaultParagraphProperties.Alignment = DevExpress.XtraRichEdit.API.Native.ParagraphAlignment.Justify
        lNewRtb.Document.DefaultParagraphProperties.FirstLineIndentType = DevExpress.XtraRichEdit.API.Native.ParagraphFirstLineIndent.Indented

        lNewRtb.Document.InsertRtfText(lNewRtb.Document.Range.End, lClauseActe)

        lNewRtb.Anchor = (AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right) ' ancré sur le top,left et right

        ' Child coordinates of a scrolled panel are relative to the visible area, so the scroll
        ' value is subtracted. For example, cPos 300 with the panel scrolled by 120 gives y = 180,
        ' which is content offset 300.
        lNewRtb.Location = New Point(0, cPos - pnlClauses.VerticalScroll.Value)
        ' Width follows the panel, while height stays at the control's own default.
        lNewRtb.Size = New Size(pnlClauses.Width, lNewRtb.Height)

        lNewRtb.Options.HorizontalRuler.Visibility = RichEditRulerVisibility.Hidden
        lNewRtb.Options.VerticalRuler.Visibility = RichEditRulerVisibility.Hidden
        lNewRtb.Options.HorizontalScrollbar.Visibility = DevExpress.XtraRichEdit.RichEditScrollbarVisibility.Hidden
        lNewRtb.Options.VerticalScrollbar.Visibility = DevExpress.XtraRichEdit.RichEditScrollbarVisibility.Visible

        AddHandler lNewRtb.SelectionChanged, AddressOf rtb_SelectionChanged

        ' For example, an editor 200 pixels high at cPos 0 moves the next one to 205, leaving a
        ' 5-pixel gap.
        cPos += lNewRtb.Height + 5

        pnlClauses.Controls.Add(lNewRtb)
        pnlClauses.Update()
        pnlClauses.Refresh()
        ' Pending paint and layout messages are processed before the panel scrolls to the new
        ' editor. Other queued events can also run at this point.
        Application.DoEvents()
        pnlClauses.ScrollControlIntoView(lNewRtb)

        ' Resizing to the current Length adds one slot. For example, with 2 names the upper bound
        ' becomes 2 and the new name lands at index 2.
        Redim Preserve cTabNomClause(cTabNomClause.Length)
        cTabNomClause(cTabNomClause.Length -1) = aNomClause

    End Sub



    Private Sub rtb_SelectionChanged(sender As Object, e As System.EventArgs)
        Dim rtb As RichEditControl = DirectCast(sender, RichEditControl)

        ' Compare cCurentRTB avec le sender courant
        If Not (cCurentRtb Is Nothing) Then
            ' Si ce n'est pas le meme RichTextBox alors
            ' On désélectionne les élements
            If Not (cCurentRtb.Equals(rtb)) Then
                ' The previous editor's selection is collapsed to zero length at its start, so
                ' only one editor shows a selection at a time.
                cCurentRtb.Document.Selection = cCurentRtb.Document.CreateRange(cCurentRtb.Document.Selection.Start, 0)

                ' On reinitialise cCurentRtb avec le RichTextBox courant
                cCurentRtb = rtb
            End If

        Else
            ' On initialise cCurentRtb avec le RichTextBox courant
            cCurentRtb = rtb
        End If

    End Sub


    Private Sub BtFermer_Click(sender As System.Object, e As System.EventArgs) Handles BtFermer.Click
        Me.Hide()
    End Sub


    ''' <summary>
    ''' Cancelling the close and hiding instead keeps the form and its clause editors alive, so they
    ''' can be shown again.
    ''' </summary>
    Private Sub FenClausesSuppr_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Me.Hide()
        e.Cancel = True

    End Sub



    Private Sub btnDetails_Click(sender As System.Object, e As System.EventArgs) Handles btnDetails.Click

        ' Copying needs a non-empty selection in the most recently selected editor.
        If cCurentRtb Is Nothing OrElse cCurentRtb.Document.Selection.Length = 0 Then
            MsgRao.ShowOk("Veuillez sélectionner le texte à insérer.")
            Return
        End If

        Dim lSelect As DevExpress.XtraRichEdit.API.Native.DocumentRange = cCurentRtb.Document.CreateRange(cCurentRtb.Document.Selection.Start, cCurentRtb.Document.Selection.Length)

        ' The selection is taken as RTF, so its formatting goes to PutToClipRtf along with the
        ' text.
        Dim lTexteSelec As String = cCurentRtb.Document.GetRtfText(lSelect)

        ModVB.PutToClipRtf(ModMain.gActe0Doc.Name, ModMain.gActe0Win, lTexteSelec, "", 0)
    End Sub

End Class
