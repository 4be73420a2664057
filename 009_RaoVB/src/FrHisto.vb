' A dialog that explains the act was drafted with an earlier version of the legal material, then
' either closes without change or saves the document, switches the version and reloads the editing
' tab of gwNewRao.
Imports Common.Logging
Public Class FrHisto


    Private Shared log As ILog = LogManager.GetLogger(GetType(FrHisto))


    Private Sub FrHisto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LbHisto.Text = "Votre acte a été rédigé à l’aide d’une version précédente de la matière juridique. Vous pouvez poursuivre votre rédaction dans cette version, ou mettre à jour l’acte dans la dernière version." & vbCrLf & vbCrLf & _
        "Attention, la mise à jour peut entraîner des pertes de personnalisations apportées après l’utilisation du questionnaire juridique. Il est recommandé de vérifier le contenu de l’acte après la mise à jour." & vbCrLf & vbCrLf & _
        "Si le résultat ne vous semble pas satisfaisant, quittez l’acte sans enregistrer pour annuler les modifications."
    End Sub

    Private Sub BtMaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtMaj.Click
        WriteTrace("****** HistoBible ****** MISE A JOUR EN DERNIERE VERSION ************")
        ' The document is saved before any version global is changed.
        gActe0Doc.Save()
        ' The current version is kept in gLastVersionBibleHisto before gVersionBibleHisto is
        ' cleared and passed with gAjourBibleHisto to HistoSetNumVersionActe.
        gLastVersionBibleHisto = gVersionBibleHisto
        gVersionBibleHisto = ""
        HistoSetNumVersionActe(gAjourBibleHisto, gVersionBibleHisto)
        HistoSetVersionDoc()
        gwNewRao.BtHistoChange.Visible = False 'Au cas ou l'on joue pas la Bible dans gwNewrao
        WriteTrace("****** HistoBible ****** DOSSIER EN VERSION """ & gVersionBibleHisto & """ ************")
        gNewRaoDejaFaite = 0
        ' The view tab is hidden and the edit tab shown before it is reloaded with Charger(True).
        gwNewRao.OngletRaoVisu1.Visible = False
        gwNewRao.OngletRaoModif1.Visible = True
        gwNewRao.OngletRaoModif1.Charger(True)
        Close()
    End Sub

    Private Sub BtAnnule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtAnnule.Click
        ' Cancelling closes the form and leaves the document and the version globals untouched.
        Close()
    End Sub

End Class
