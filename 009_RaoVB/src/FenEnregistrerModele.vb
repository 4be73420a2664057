' Asks for a name to save a model under. After the form closes, the caller reads Validation, which
' is True only after a save with a non-empty name, and NouveauNom.
Imports Authentic.Windows.Forms
Imports Common.Logging
Public Class FenEnregistrerModele
	Private Shared log As ILog = LogManager.GetLogger(GetType(FenEnregistrerModele))
	''' <summary>
	''' False by default, so closing the window without a button click counts as a cancel.
	''' </summary>
	Private cValidation As Boolean = False

	Public ReadOnly Property NouveauNom() As String
		Get
			Return tbNouveauNom.Text
		End Get
	End Property

    Public ReadOnly Property Validation() As Boolean
        Get
            Return cValidation
        End Get
    End Property

	Private Sub BtnAnnuler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnuler.Click
		Me.cValidation = False
        Me.Close()
    End Sub

    Private Sub BtnEnregistrer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEnregistrer.Click
        ' Only the empty string is rejected, so a name made only of spaces is accepted; on
        ' rejection the form stays open with focus back on the name box.
        If (tbNouveauNom.Text = "") Then
            MsgRao.ShowOk("Veuillez insérer un nom pour le modèle.")
            tbNouveauNom.Focus()
            Exit Sub
        End If
        Me.cValidation = True
        Me.Close()
    End Sub
End Class
