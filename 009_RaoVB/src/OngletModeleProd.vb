' Manages Word templates kept on a server and applies one to the document of the currently
' selected product. A client service is created on load with the global token. It lists,
' downloads, uploads and deletes template files, and the list box is refilled from it after each
' upload or deletion. Applying a template, whether it was downloaded or picked locally, closes the
' product's open document without saving, copies the template over that document's working copy,
' reopens it and then replaces its variables. Server errors raised as RestException show their own
' message, and other errors from server calls are logged and reported with a generic message.
Imports Authentic.Rao.Word
Imports Common.Logging
Imports Authentic.Outils
Imports System.IO
Imports Authentic.Utile

Public Class OngletModeleProd

    Private Shared log As ILog = LogManager.GetLogger(GetType(OngletModele))

    Private ftpredactFileProvider As Authentic.IO.FtpRedact.FtpRedactFileProvider
    ''' <summary>
    ''' Created in the Load handler rather than the constructor, so every button handler and
    ''' ChargerListeModele need Load to have run first; it carries the global gToken.
    ''' </summary>
    Dim wsFichierClient As Authentic.Portail.Services.IFichierClientService

    Public Sub New()
        InitializeComponent()
        ftpredactFileProvider = New Authentic.IO.FtpRedact.FtpRedactFileProvider(New DirectoryInfo(Authentic.Outils.ConfigurationManager.Configuration.RepertoireTravail))
    End Sub

    Private Sub OngletModeleProd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        wsFichierClient = New Authentic.Portail.Services.Rest.FichierClientService(gToken)
    End Sub

    Private Sub btnSupprimerModele_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSupprimerModele.Click
        If lbModelesEtude.SelectedItem Is Nothing Then
            Authentic.Windows.Forms.CustomMessageBox.Afficher("Vous devez sélectionner le modèle à supprimer dans la liste.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
        ElseIf Authentic.Windows.Forms.CustomMessageBox.Afficher("Etes-vous sûr de vouloir supprimer ce modèle?", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Question, "", "") = DialogResult.Yes Then
            Try
                ' Deletes the selected entry by its SelectedValue, then reloads the list so the
                ' entry disappears; if the call throws, the list is left as it was.
                wsFichierClient.DeleteFichier(Authentic.Portail.Services.E_Type_Fichier_Client.Modele, lbModelesEtude.SelectedValue.ToString)
                ChargerListeModele()
            Catch ex As Authentic.Portail.RestException
                Authentic.Windows.Forms.CustomMessageBox.Afficher(ex.ErrorMessage, Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
            Catch ex As Exception
                log.Error(ex.Message, ex)
                Authentic.Windows.Forms.CustomMessageBox.Afficher("Erreur lors de la suppression du modèle sur le serveur.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
            End Try
        End If
    End Sub

    Private Sub btnUtiliserModele_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUtiliserModele.Click
        If lbModelesEtude.SelectedItem Is Nothing Then
            Authentic.Windows.Forms.CustomMessageBox.Afficher("Vous devez sélectionner le modèle à utiliser dans la liste.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
        Else
            Try
                Dim nomFichier As String = lbModelesEtude.SelectedItem.ToString
                ' The template is downloaded into the working folder under its own name. The
                ' setting is concatenated directly, so it must end with a separator: "C:\Travail\"
                ' & "contrat.doc" gives "C:\Travail\contrat.doc".
                Dim fic As New FileInfo(My.MySettings.Default.RepertoireTravail & nomFichier)
                wsFichierClient.GetFichier(Authentic.Portail.Services.E_Type_Fichier_Client.Modele, nomFichier, fic)

                AppliquerModele(fic)
            Catch ex As Authentic.Portail.RestException
                Authentic.Windows.Forms.CustomMessageBox.Afficher(ex.ErrorMessage, Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
            Catch ex As Exception
                log.Error(ex.Message, ex)
                Authentic.Windows.Forms.CustomMessageBox.Afficher("Erreur lors de l'utilisation du modèle.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
            End Try
        End If
    End Sub

    Private Sub btnAjouterModele_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAjouterModele.Click
        If tbCheminModelePerso.Text = "" Then
            Authentic.Windows.Forms.CustomMessageBox.Afficher("Vous devez choisir un modèle.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
        Else
            Dim fi As FileInfo
            Try
                ' A path starting with \\ (a network share) is first copied into a fixed local
                ' folder under the same file name, overwriting any earlier copy. That local copy
                ' is what gets checked and uploaded; any other path is used as it stands.
                If tbCheminModelePerso.Text.StartsWith("\\") Then
                    Dim fic As FileInfo = New FileInfo(tbCheminModelePerso.Text)
                    fi = New FileInfo("C:\Pelvimex\Authentic\Fichiers\" & FileNameEx.GetFileName(fic).Name)
                    FileEx.CopyTo(fic, fi, True)
                Else
                    fi = New FileInfo(tbCheminModelePerso.Text)
                End If
                If Not fi.Exists Then
                    Authentic.Windows.Forms.CustomMessageBox.Afficher("Le fichier modèle " + fi.FullName + " n'a pas été trouvé.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
                    Exit Sub
                End If
            Catch ex As Exception
                ' Any error while building, copying or checking the path ends here with one
                ' generic message and is not logged.
                Authentic.Windows.Forms.CustomMessageBox.Afficher("Le chemin de votre modèle n'est pas conforme ou n'a pas été trouvé.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
                Exit Sub
            End Try

            Try
                ' The upload is stored under the bare file name. The text box is cleared and the
                ' list reloaded only when the upload succeeds, so on failure the user can retry
                ' with the same path.
                wsFichierClient.PutFichier(Authentic.Portail.Services.E_Type_Fichier_Client.Modele, FileNameEx.GetFileName(fi).Name, fi)
                tbCheminModelePerso.Text = ""
                ChargerListeModele()
            Catch ex As Authentic.Portail.RestException
                Authentic.Windows.Forms.CustomMessageBox.Afficher(ex.ErrorMessage, Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
            Catch ex As Exception
                log.Error(ex.Message, ex)
                Authentic.Windows.Forms.CustomMessageBox.Afficher("Erreur lors de l'enregistrement de votre modèle sur le serveur.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
            End Try
        End If
    End Sub

    Private Sub btnParcourrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnParcourrir.Click
        Dim op As New OpenFileDialog

        ' Only .doc files are offered. Cancelling the dialog clears the text box, so the add and
        ' apply buttons then refuse to go on.
        op.Filter = "Modèle de document (*.doc)|*.doc"
        op.RestoreDirectory = True
        op.Multiselect = False
        If op.ShowDialog = Windows.Forms.DialogResult.OK Then
            tbCheminModelePerso.Text = op.FileName
        Else
            tbCheminModelePerso.Text = ""
        End If
    End Sub

    Private Sub btnAppliquerModelePerso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAppliquerModelePerso.Click
        If tbCheminModelePerso.Text = "" Then
            Authentic.Windows.Forms.CustomMessageBox.Afficher("Vous devez choisir un modèle.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
        Else
            Dim fi As FileInfo
            Try
                ' Unlike the add button, a network path is opened in place here, without a local
                ' copy, and exceptions from AppliquerModele are not caught in this handler.
                fi = New FileInfo(tbCheminModelePerso.Text)
                If Not fi.Exists Then
                    Authentic.Windows.Forms.CustomMessageBox.Afficher("Le fichier modèle " + fi.FullName + " n'a pas été trouvé.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
                    Exit Sub
                End If
            Catch ex As Exception
                Authentic.Windows.Forms.CustomMessageBox.Afficher("Le chemin de votre modèle n'est pas conforme ou n'a pas été trouvé.", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Information, "", "")
                Exit Sub
            End Try

            AppliquerModele(fi)
        End If
    End Sub

    Public Sub ChargerListeModele()
        lbModelesEtude.Sorted = True
        ' Replaces the whole list with the server's current list of templates.
        lbModelesEtude.DataSource = wsFichierClient.GetListeFichier(Authentic.Portail.Services.E_Type_Fichier_Client.Modele)
    End Sub

    Public Sub AppliquerModele(ByVal fiModele As FileInfo)
        ' Only a No answer stops here; any other dialog result lets the import go on.
        If Authentic.Windows.Forms.CustomMessageBox.Afficher("L'import écrasera le document en cours. Etes-vous sûr de vouloir poursuivre ?", Authentic.Windows.Forms.CustomMessageBox.typeMsgBox.Question, "", "") = Windows.Forms.DialogResult.No Then Exit Sub

        ' The target is the product selected on the production tab. Its NomDoc names the
        ' working-copy file and is also the argument passed to both macros.
        Dim OngletProd As LigneProduit = gwNewRao.OngletProd1.laraoprod.ProduitSelection
        Dim nomPrd As String = OngletProd.NomDoc

        ' WordStopCancelSave and WordStartCancelSave bracket the close and reopen. Both get the
        ' product name and this process id. The start call runs even when the reopen fails.
        gMonWord.Run(MacroName:="WordStopCancelSave", varg1:=nomPrd, varg2:=Process.GetCurrentProcess.Id)

        ' Closed without saving, because the working copy is about to be overwritten; any unsaved
        ' edits in the open document are lost.
        OngletProd.MonDoc.Close(False)

        Try
            ' The template overwrites the working copy at the working folder plus the product
            ' name, with the same concatenation rule as the download.
            fiModele.CopyTo(My.MySettings.Default.RepertoireTravail + nomPrd, True)
            OngletProd.MonDoc = gMonWord.Documents.Open(My.MySettings.Default.RepertoireTravail + nomPrd, ConfirmConversions:=False, ReadOnly:=Microsoft.Office.Interop.Word.WdDocumentType.wdTypeDocument, AddToRecentFiles:=True)
        Catch
            ' The working copy is reopened as it stands so the product keeps an open document.
            OngletProd.MonDoc = gMonWord.Documents.Open(My.MySettings.Default.RepertoireTravail + nomPrd, ConfirmConversions:=False, ReadOnly:=Microsoft.Office.Interop.Word.WdDocumentType.wdTypeDocument, AddToRecentFiles:=True)
            ' Rethrowing skips RemplacerVariables, so variables are replaced only after a
            ' successful copy and reopen.
            Throw
        Finally
            gMonWord.Run("WordStartCancelSave", nomPrd, Process.GetCurrentProcess.Id)
        End Try

        RemplacerVariables(nomPrd)
    End Sub

    Public Sub RemplacerVariables(ByVal nomPrd As String)
        Dim numLig As String = ""

        ' VBInitRtf runs only while gStrDebClause is still Nothing, so repeated imports do not
        ' initialise again.
        If gStrDebClause Is Nothing Then VBInitRtf()

        Dim i As Integer
        Dim affichabletab(), tabvar(), tabvar_LIGNE(), producDocTab(), tabref(), tabrefProd() As String
        ' GetVarFromDoc reads the document named nomPrd and is passed i and the arrays declared
        ' above. The i > 0 test below is the only gate on the rest of the method.
        GetVarFromDoc(numLig, nomPrd, i, affichabletab, tabvar, tabvar_LIGNE, tabref, 0, 1, 0)

        ' When i stays at zero, the document is left as it was reopened. Otherwise the arrays are
        ' converted by VBGetTabVarFromC and MajDocAfterMonteFic writes the values back into
        ' nomPrd.
        If i > 0 Then
            VBGetTabVarFromC(affichabletab, producDocTab, tabvar, tabrefProd, 1, 1)
            MajDocAfterMonteFic(nomPrd, "", affichabletab, producDocTab, tabvar, tabrefProd, 1, 0)
        End If
    End Sub
End Class
