' Dialog that shows RTF text and lets the user copy a selected passage into a read-only box,
' stored per vendor in the shared array gTabPVI. The caller sets DialMentionRtf before the form
' loads. Load fills the combo lists, then shows the stored text if all vendors share it. Copy
' writes the selection to one vendor's slot or to all of them, and changing the vendor shows that
' vendor's stored text.
Imports Common.Logging
Public Class ModMentionDial

    Private Shared log As ILog = LogManager.GetLogger(GetType(ModMentionDial))

    ' Declaration d'une variable de la valeur saisie dans la fenetre
    Public DialMentionRtf As String

    ''' <summary>
    ''' Vendor count without the leading "Tous les vendeurs" entry, so slot i of gTabPVI matches
    ''' combo index i + 1.
    ''' </summary>
    Public gNbVendeur As Integer

    Public gNbImmeuble As Integer

    Private Sub ModMentionDial_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Ecriture du contenu RTF dans le RichTextBox
        RtbDoc.Rtf = DialMentionRtf

        RtbDoc.RightMargin = RtbDoc.Width - 200

        ModMention.gDialMention.CbVendeur.Items.Add("Tous les vendeurs")
        ModMention.gDialMention.CbImm.Items.Add("Tous les immeubles")
        ChargerIntervenants()
        ChargerImmeubles()

        ' SelectedIndexChanged 
        CbVendeur.SuspendLayout()
        ' Setting index 0 raises SelectedIndexChanged, which clears TbExo, so the shared value is
        ' computed after this.
        CbVendeur.SelectedIndex = 0
        CbVendeur.ResumeLayout()

        'Mémorise le nb de vendeurs et le nb d'immeubles
        gNbVendeur = ModMention.gDialMention.CbVendeur.Items.Count - 1
        gNbImmeuble = ModMention.gDialMention.CbImm.Items.Count - 1


        'Renseigne la 1ere valeur de tbExo et les autres si elles sont identiques
        Dim i As Integer
        Dim exo As String = ""

        If gTabPVI IsNot Nothing Then
            ' Slots that are Nothing are skipped. With values "A", Nothing, "A" the box shows "A";
            ' with "A", "B" it stays empty.
            For i = 0 To gNbVendeur - 1
                If gTabPVI IsNot Nothing Then
                    If gTabPVI.Length > i AndAlso gTabPVI(i) IsNot Nothing Then
                        If exo = "" Then
                            exo = gTabPVI(i)
                        ElseIf gTabPVI(i) <> exo Then
                            exo = ""
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
        TbExo.Text = exo
    End Sub

    Private Sub BtOk_Click(sender As Object, e As EventArgs) Handles BtOk.Click

        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub BtAnnuler_Click(sender As Object, e As EventArgs) Handles BtAnnuler.Click

        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub BtCopier_Click(sender As Object, e As EventArgs) Handles BtCopier.Click

        ' Line breaks are removed before measuring. For example, "  abc" + CRLF + "def " becomes
        ' "abcdef", which has 6 characters and is rejected.
        Dim newStr As String = RtbDoc.SelectedText.Replace(vbCr, "").Replace(vbLf, "").Trim()

        If newStr.Length < 10 Then
            MsgBox("Veuillez sélectionner du texte dont le contenu est cohérent.",, "Redacto")
            Exit Sub
        End If

        TbExo.Text = newStr

        'Renseigne tbExo dans les réponses possibles selon le vendeur sélectionné
        If gTabPVI Is Nothing Then
            ' The array is grown to one slot per combo entry, and Preserve keeps the texts already
            ' stored.
            ReDim gTabPVI(0 To CbVendeur.Items.Count - 1)
        ElseIf gTabPVI.Length < CbVendeur.Items.Count Then
            ReDim Preserve gTabPVI(0 To CbVendeur.Items.Count - 1)
        End If

        ' Index 0 ("Tous les vendeurs") writes the text to every slot. Any other index writes only
        ' slot index − 1.
        If CbVendeur.SelectedIndex = 0 Then
            Dim j As Integer
            For j = 0 To gTabPVI.Length - 1
                gTabPVI(j) = TbExo.Text
            Next
        ElseIf CbVendeur.SelectedIndex > 0 Then
            gTabPVI(CbVendeur.SelectedIndex - 1) = TbExo.Text
        End If

    End Sub

    Private Sub TbExo_KeyDown(sender As Object, e As KeyEventArgs) Handles TbExo.KeyDown
        ' Swallowing keys stops typing, so TbExo only changes through copy or vendor selection.
        e.Handled = True
    End Sub

    Private Sub TbExo_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TbExo.KeyPress
        e.Handled = True
    End Sub

    Private Sub ModMentionDial_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' The guard keeps the right margin positive when the control gets narrower than 200
        ' pixels.
        If RtbDoc.Width - 200 > 0 Then
            RtbDoc.RightMargin = RtbDoc.Width - 200
        End If
    End Sub

    Private Sub RtbDoc_Click(sender As Object, e As EventArgs) Handles RtbDoc.Click
    End Sub

    Private Sub RtbDoc_MouseDown(sender As Object, e As MouseEventArgs) Handles RtbDoc.MouseDown

    End Sub

    Private Sub TbExo_Click(sender As Object, e As EventArgs) Handles TbExo.Click

    End Sub

    Private Sub TbExo_MouseDown(sender As Object, e As MouseEventArgs) Handles TbExo.MouseDown
    End Sub

    Private Sub CbVendeur_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbVendeur.SelectedIndexChanged
        ' Index 0 has no slot of its own, so the box stays empty for "all vendors".
        TbExo.Text = ""
        If CbVendeur.SelectedIndex > 0 AndAlso gTabPVI IsNot Nothing Then
            TbExo.Text = gTabPVI(CbVendeur.SelectedIndex - 1)
        End If
    End Sub


End Class
