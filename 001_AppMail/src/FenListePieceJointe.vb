''' <summary>
''' Liste de ce qui va être intégré : une ligne titre par mail (son objet, que l'utilisateur peut
''' renommer) et une ligne par pièce jointe (à cocher, avec son nouveau nom sans extension).
''' Valider reporte les choix dans la liste reçue ; sortir autrement laisse gSortieSSRienFaire vrai.
''' </summary>
Public Class FenListePieceJointe
    Inherits System.Windows.Forms.Form

    ''' <summary>Vrai tant que l'utilisateur n'a pas validé : rien n'est alors intégré.</summary>
    Public gSortieSSRienFaire As Boolean = True

    Private mFich() As infoFichierJoint
    Private mLignes As New List(Of ucMailEtFichierJoint)

    Friend WithEvents pnlListe As New System.Windows.Forms.FlowLayoutPanel With {
        .Location = New Point(8, 8), .Size = New Size(590, 300), .AutoScroll = True,
        .FlowDirection = System.Windows.Forms.FlowDirection.TopDown, .WrapContents = False}
    Friend WithEvents btnValider As New System.Windows.Forms.Button With {.Text = "Valider", .Location = New Point(400, 318), .Size = New Size(95, 26)}
    Friend WithEvents btnAnnuler As New System.Windows.Forms.Button With {.Text = "Annuler", .Location = New Point(503, 318), .Size = New Size(95, 26)}

    Public Sub New(ByVal fich() As infoFichierJoint, ByVal iChoix As Integer)
        ' fich ne tient que ce que le choix iChoix intègre : la liste le montre tel quel.
        mFich = fich
        Me.Text = "Éléments à intégrer dans AUTHENTIC"
        Me.ClientSize = New Size(606, 352)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.BackColor = Color.FromArgb(223, 240, 248)
        Me.AcceptButton = btnValider
        Me.CancelButton = btnAnnuler
        Me.Controls.AddRange(New Control() {pnlListe, btnValider, btnAnnuler})
    End Sub

    ''' <summary>Une ligne par élément de la liste, dans son ordre.</summary>
    Public Sub preparationListe()
        pnlListe.Controls.Clear()
        mLignes.Clear()
        For Each lElement As infoFichierJoint In mFich
            Dim lLigne As New ucMailEtFichierJoint
            If lElement.nomPieceJointe = "" Then
                lLigne.type = "M"c
                lLigne.lblMail.Text = lElement.objet
                lLigne.pnlContenuEmail.Visible = False
            Else
                lLigne.type = "P"c
                lLigne.cbFichierJoint.Checked = lElement.aPrendreEnCompte
                lLigne.cobFichierJoint.Text = IO.Path.GetFileNameWithoutExtension(lElement.nomPieceJointe)
                lLigne.pnlTitreEmail.Visible = False
            End If
            mLignes.Add(lLigne)
            pnlListe.Controls.Add(lLigne)
        Next
    End Sub

    Private Sub btnValider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValider.Click
        For i As Integer = 0 To mLignes.Count - 1
            If mLignes(i).type = "M"c Then
                mFich(i).objetModifie = mLignes(i).lblMail.Text
            Else
                mFich(i).aPrendreEnCompte = mLignes(i).cbFichierJoint.Checked
                mFich(i).nomPieceJointeModifie = mLignes(i).cobFichierJoint.Text
            End If
        Next
        gSortieSSRienFaire = False
        Me.Close()
    End Sub

    Private Sub btnAnnuler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnuler.Click
        gSortieSSRienFaire = True
        Me.Close()
    End Sub

End Class
