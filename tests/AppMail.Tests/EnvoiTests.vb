Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>ENVOI, ENVOIMICEN, ENVOICOMPTA, PDFENVOI : le mail part par Outlook avec ses pièces jointes.</summary>
Public Class EnvoiTests

    ''' <summary>
    ''' Each test starts from the state Vider leaves, then writes two attachments in different
    ''' encodings, Latin-1 for the first and the default for the second; both contents must come
    ''' back unchanged in the sent mail.
    ''' </summary>
    Public Sub New()
        Vider()
        File.WriteAllText(Local & "Fichiers\devis.txt", "Devis n°12", Latin1)
        File.WriteAllText(Local & "Fichiers\plan.txt", "Plan cadastral")
    End Sub

    <Theory>
    <InlineData("ENVOI")>
    <InlineData("ENVOIMICEN")>
    <InlineData("ENVOICOMPTA")>
    Public Sub LeMailPartAvecSesDestinatairesEtSesPiecesJointes(ByVal pVerbe As String)
        ' The command line is pipe-separated: the verb, then the recipients joined by semicolons,
        ' then one full path per attachment. All three verbs must give the same result here.
        Call New Pilote().Lancer(pVerbe & "|a@notaires.fr;b@banque.fr|" & Local & "Fichiers\devis.txt|" & Local & "Fichiers\plan.txt")

        ' Envoyes is read as sent mails, each a pair of the recipient string and a map from
        ' attachment file name to content. Exactly one mail must exist.
        Dim lEnvoi = Assert.Single(Envoyes())
        Assert.Equal("a@notaires.fr;b@banque.fr", lEnvoi.Key)
        Assert.Equal("Devis n°12", lEnvoi.Value("devis.txt"))
        Assert.Equal("Plan cadastral", lEnvoi.Value("plan.txt"))
    End Sub

    <Fact>
    Public Sub PdfEnvoiJointChaqueDocumentConvertiEnPdf()
        ' The RTF and text sources must each reach the mail as a PDF named after the source with
        ' its extension swapped: lettre.rtf becomes lettre.pdf and releve.txt becomes releve.pdf.
        File.WriteAllText(Local & "Fichiers\lettre.rtf", "{\rtf1\ansi Maître Martin\par Objet : vente}", Latin1)
        File.WriteAllText(Local & "Fichiers\releve.txt", "Relevé de compte", Latin1)

        Call New Pilote().Lancer("PDFENVOI|compta@etude.fr|" & Local & "Fichiers\lettre.rtf|" & Local & "Fichiers\releve.txt")

        Dim lEnvoi = Assert.Single(Envoyes())
        Assert.Equal("compta@etude.fr", lEnvoi.Key)
        Assert.Equal({"lettre.pdf", "releve.pdf"}, lEnvoi.Value.Keys.OrderBy(Function(k) k))
        Assert.StartsWith("%PDF-", lEnvoi.Value("lettre.pdf"))
        ' Each line must appear as a PDF string operand followed by the ' operator, so the RTF
        ' \par has to give two separate text lines.
        Assert.Contains("(Maître Martin) '", lEnvoi.Value("lettre.pdf"))
        Assert.Contains("(Objet : vente) '", lEnvoi.Value("lettre.pdf"))
        Assert.Contains("(Relevé de compte) '", lEnvoi.Value("releve.pdf"))
    End Sub

    ''' <summary>Un envoi qui échoue est tracé et tenté une seconde fois ; le second échec est tracé aussi.</summary>
    <Fact>
    Public Sub UnEnvoiEnEchecEstTenteDeuxFoisPuisTrace()
        ' Tracing is on only while this flag file exists. Finally removes it so later tests run
        ' without tracing.
        File.WriteAllText(Local & "exe\RaoVBTraceActive.txt", "1")
        Try
            Dim lTrace As String = Local & "Journaux\RaoVBTrace.txt"
            ' The trace file may already hold errors from earlier runs, so this count is the
            ' baseline. A missing file counts as zero.
            Dim lAvant As Integer = If(File.Exists(lTrace), File.ReadAllLines(lTrace).Count(Function(l) l.Contains("Erreur ENVOIMAIL")), 0)

            Call New Pilote().Lancer("ENVOI|a@notaires.fr|" & Local & "Fichiers\absent.pdf")

            Assert.Empty(Envoyes())
            ' A missing attachment makes the send fail. No mail goes out, and two new error lines
            ' must appear, one per attempt.
            Assert.Equal(lAvant + 2, File.ReadAllLines(lTrace).Count(Function(l) l.Contains("Erreur ENVOIMAIL")))
        Finally
            File.Delete(Local & "exe\RaoVBTraceActive.txt")
        End Try
    End Sub

End Class
