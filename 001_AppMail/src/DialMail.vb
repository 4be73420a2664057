''' <summary>
''' Dialogue de réception : l'utilisateur cherche un client (nom, prénom) ou un dossier (numéro,
''' libellé), choisit le client (ListBox1), le dossier (ListBox2) et l'acte (ListBox3), puis
''' intègre dans AUTHENTIC les mails sélectionnés dans Outlook, leurs pièces jointes ou les deux.
''' Les critères et les cases sont gardés d'une fois sur l'autre (Preference).
''' </summary>
Public Class DialMail

    ''' <summary>Profil de l'utilisateur : la dernière recherche et les cases cochées.</summary>
    Public Const FICHIER_PROFIL As String = "C:\Pelvimex\Authentic\Fichiers\PreferenceMail.xml"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Remplit les critères et les cases depuis le profil, ou leurs valeurs par défaut.</summary>
    Public Sub chargementProfile()
        Dim lProfil As Preference = Nothing
        If IO.File.Exists(FICHIER_PROFIL) Then
            lProfil = Deserialiser(FICHIER_PROFIL, GetType(Preference))
        End If
        If lProfil Is Nothing Then lProfil = New Preference
        txtNom.Text = lProfil.Nom
        txtPrenom.Text = lProfil.Prenom
        txtDossier1.Text = lProfil.NumDossier1
        txtDossier2.Text = lProfil.NumDossier2
        txtDossier3.Text = lProfil.NumDossier3
        txtLibDossier.Text = lProfil.LibDossier
        CheckBox1.Checked = lProfil.ConservationCourrier
        chkMail.Checked = lProfil.EnvoiCourrier
        chkPiecesJointes.Checked = lProfil.EnvoiPieceJointe
    End Sub

    Private Sub sauvegardeProfile()
        Dim lProfil As New Preference
        lProfil.Nom = txtNom.Text
        lProfil.Prenom = txtPrenom.Text
        lProfil.NumDossier1 = txtDossier1.Text
        lProfil.NumDossier2 = txtDossier2.Text
        lProfil.NumDossier3 = txtDossier3.Text
        lProfil.LibDossier = txtLibDossier.Text
        lProfil.ConservationCourrier = CheckBox1.Checked
        lProfil.EnvoiCourrier = chkMail.Checked
        lProfil.EnvoiPieceJointe = chkPiecesJointes.Checked
        Serialiser(FICHIER_PROFIL, GetType(Preference), lProfil)
    End Sub

    Private Sub btnRechercher_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRechercher.Click
        For Each lListe As ListBox In New ListBox() {ListBox1, ListBox2, ListBox3}
            lListe.DataSource = Nothing
            lListe.Items.Clear()
            lListe.Enabled = True
        Next
        rechercher(txtNom.Text, txtPrenom.Text, txtDossier1.Text, txtDossier2.Text, txtDossier3.Text, txtLibDossier.Text)
    End Sub

    ''' <summary>Le client choisi : ses dossiers dans ListBox2, les actes sont à choisir à nouveau.</summary>
    Private Sub ListBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.Click
        If ListBox1.SelectedValue Is Nothing Then Return
        ListBox3.DataSource = Nothing
        clientToDossier(ListBox1.SelectedValue)
    End Sub

    ''' <summary>Le dossier choisi : ses actes dans ListBox3.</summary>
    Private Sub ListBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.Click
        If ListBox2.SelectedValue Is Nothing Then Return
        dossierToActes(ListBox2.SelectedValue)
    End Sub

    ''' <summary>
    ''' Choix 0 : le mail et ses pièces jointes ; 1 : le mail ; 2 : les pièces jointes.
    ''' </summary>
    Private Sub btnIntegrer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIntegrer.Click
        Dim iChoix As Integer
        If chkMail.Checked And chkPiecesJointes.Checked Then
            iChoix = 0
        ElseIf chkMail.Checked Then
            iChoix = 1
        ElseIf chkPiecesJointes.Checked Then
            iChoix = 2
        Else
            MsgBox("Cochez le mail, les pièces jointes ou les deux.")
            Return
        End If
        sauvegardeProfile()

        Dim fich() As infoFichierJoint = preparationMail(iChoix)
        If fich Is Nothing Then
            MsgBox("Aucun mail à intégrer.")
            Return
        End If
        integrerMailPJ(fich, iChoix)
    End Sub

    Private Sub btnFermer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFermer.Click
        Me.Close()
    End Sub

End Class
