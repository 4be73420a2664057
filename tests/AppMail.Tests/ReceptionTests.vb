''' <summary>
''' RECEPTION : le dialogue cherche le client ou le dossier, puis classe les mails sélectionnés et
''' leurs pièces jointes sur le serveur ; Outlook garde la trace de l'intégration.
''' </summary>
Public Class ReceptionTests

    ''' <summary>
    ''' Mail takes an id, a subject, a received date as day/month/year time, then pairs of
    ''' attachment name and content. M1 carries three attachments and M2 one; the dates later become
    ''' the saved .msg names.
    ''' </summary>
    Public Sub New()
        Vider()
        Mail("M1", "Compromis Dupont", "31/01/2024 10:20:30", "compromis.pdf", "PDF compromis", "image001.png", "logo", "notes.txt", "notes")
        Mail("M2", "Pièces d'identité", "01/02/2024 08:05:00", "cni.docx", "DOCX cni")
    End Sub

    <Fact>
    Public Sub LesDeuxMailsEtLeursPiecesJointesVontDansLActeDuDossier()
        ' Both mails are selected before the run, so one pass of the dialog classes both.
        Selectionner("M1", "M2")
        Dim lPilote As New Pilote
        lPilote.Quand(Of AppMail.DialMail)(
            Sub(d)
                ' A search by file number disables the client list (ListBox1), so the target comes
                ' from the file list (ListBox2) and then the deed list (ListBox3).
                d.txtDossier1.Text = "2024-00"
                d.btnRechercher.PerformClick()
                Assert.False(d.ListBox1.Enabled)
                d.ListBox2.SelectedIndex = 1
                ' Setting SelectedIndex does not raise Click, so Cliquer calls the protected
                ' OnClick by reflection to run the list's click handling.
                Cliquer(d.ListBox2)
                d.ListBox3.SelectedIndex = 1
                d.CheckBox1.Checked = False
                d.chkMail.Checked = True
                d.chkPiecesJointes.Checked = True
                d.btnIntegrer.PerformClick()
            End Sub).Quand(Of AppMail.FenListePieceJointe)(
            Sub(f)
                Dim lLignes = f.pnlListe.Controls.Cast(Of AppMail.ucMailEtFichierJoint)().ToList()
                ' There is one row per mail followed by its attachment rows: M for a mail, P for
                ' an attachment. M1 shows two attachment rows although it carries three.
                Assert.Equal("MPPMP", New String(lLignes.Select(Function(l) l.type).ToArray()))
                ' Row 1 is M1's first attachment row. Its new name keeps the original extension
                ' and is saved as Compromis signé.pdf.
                lLignes(1).cobFichierJoint.Text = "Compromis signé"
                ' Row 3 is M2's mail row. Editing its label changes the subject recorded for that
                ' mail, while the .msg name still comes from the received time.
                lLignes(3).lblMail.Text = "CNI & livret des vendeurs"
                f.btnValider.PerformClick()
            End Sub)
        ' Both steps are queued before the run starts; Lancer only returns once the program has
        ' finished.
        lPilote.Lancer("RECEPTION|JDUPONT")

        ' The choices made in the lists (index 1 in each) lead to folder 502 and deed ACT2 on the
        ' server.
        Dim lActe As String = Path.Combine(Fichiers, "E_ASP_STOCK_IN", "Dossiers", "502", "ACT2")
        ' A saved message is named Email plus its received time as yyyyMMddHHmmss: 31/01/2024
        ' 10:20:30 gives Email20240131102030.msg.
        Assert.Equal("message M1", File.ReadAllText(Path.Combine(lActe, "Mails", "Email20240131102030.msg")))
        Assert.Equal("message M2", File.ReadAllText(Path.Combine(lActe, "Mails", "Email20240201080500.msg")))
        ' The ordinal sort puts uppercase C before lowercase c, which fixes the order of the
        ' expected array.
        Assert.Equal({"Compromis signé.pdf", "cni.docx"}, Directory.GetFiles(Path.Combine(lActe, "PiecesJointes")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal))
        Assert.Equal("PDF compromis", File.ReadAllText(Path.Combine(lActe, "PiecesJointes", "Compromis signé.pdf")))

        ' Records come back in write order, so the subjects are compared in mail order, the second
        ' one being the edited label.
        Dim lMails = Enregistrements("mails.txt")
        Assert.Equal({"Compromis Dupont", "CNI & livret des vendeurs"}, lMails.Select(Function(m) m("MAILOBJ")))
        Assert.All(lMails, Sub(m)
                               Assert.Equal("502", m("MAILNUMDOS"))
                               Assert.Equal("7002", m("MAILNUMACT"))
                               Assert.Equal("R", m("MAILTYPE"))
                           End Sub)
        ' PJMES holds the attachment file name as saved, including the rename.
        Assert.Equal({"Compromis signé.pdf", "cni.docx"}, Enregistrements("piecesjointes.txt").Select(Function(p) p("PJMES")))

        ' When the mail is not kept, each mail is deleted from Outlook, gets the attachments
        ' suffix and a blue flag icon.
        For Each lId In {"M1", "M2"}
            Assert.True(Supprime(lId))
            Assert.EndsWith(" --PJ Intégrées dans AUTHENTIC--", Lire(lId).Subject)
            Assert.Equal(Microsoft.Office.Interop.Outlook.OlFlagIcon.olBlueFlagIcon, Lire(lId).FlagIcon)
        Next
    End Sub

    ''' <summary>Le mail seul, chez le client, gardé dans Outlook ; le classer une seconde fois est refusé.</summary>
    <Fact>
    Public Sub LeMailSeulVaChezLeClientEtResteDansOutlook()
        ' The same lambda serves two runs, so it must also work when the mail is already classed.
        Selectionner("M2")
        Dim lPilote As New Pilote
        Dim lClasser = Sub(d As AppMail.DialMail)
                           ' The name search accepts a % wildcard and a lower-case first name, and
                           ' exactly one client must match.
                           d.txtNom.Text = "dup%"
                           d.txtPrenom.Text = "anne"
                           d.btnRechercher.PerformClick()
                           Assert.Equal({"DUPUIS Anne"}, d.ListBox1.Items.Cast(Of Object)().Select(Function(i) d.ListBox1.GetItemText(i)))
                           d.ListBox1.SelectedIndex = 0
                           ' With CheckBox1 checked, the mail stays in Outlook, as Supprime shows
                           ' below. With attachments unchecked, only the .msg goes under the
                           ' client folder.
                           d.CheckBox1.Checked = True
                           d.chkMail.Checked = True
                           d.chkPiecesJointes.Checked = False
                           d.btnIntegrer.PerformClick()
                           d.btnFermer.PerformClick()
                       End Sub
        ' Quand infers T as DialMail from the lambda's parameter type, so this is the same step as
        ' Quand(Of AppMail.DialMail).
        lPilote.Quand(lClasser).Quand(Of AppMail.FenListePieceJointe)(Sub(f) f.btnValider.PerformClick())
        lPilote.Lancer("RECEPTION|JDUPONT")

        ' Only one record is written, tied to the client (MAILNUMPPH 12) rather than to a file and
        ' deed.
        Dim lMail = Assert.Single(Enregistrements("mails.txt"))
        Assert.Equal("12", lMail("MAILNUMPPH"))
        ' MAILREP holds the web path of the client's Mails folder under PPH12, ending with a
        ' slash.
        Assert.Equal("http://127.0.0.1:18080/Pelvimex/Clients/PPH12/Mails/", lMail("MAILREP"))
        Assert.True(File.Exists(Path.Combine(Fichiers, "E_ASP_STOCK_IN", "Clients", "PPH12", "Mails", "Email20240201080500.msg")))
        Assert.False(Supprime("M2"))
        ' A kept mail gets a different suffix from a deleted one, and it is marked through its
        ' flag status rather than a coloured icon.
        Assert.Equal("Pièces d'identité --Intégré dans AUTHENTIC--", Lire("M2").Subject)
        Assert.Equal(Microsoft.Office.Interop.Outlook.OlFlagStatus.olFlagMarked, Lire("M2").FlagStatus)

        Dim lEncore As New Pilote
        ' The second run adds a message step after the dialog. The refusal must be the only
        ' message, and no second record may be written.
        lEncore.Quand(lClasser).Quand(Of AppMail.FenListePieceJointe)(Sub(f) f.btnValider.PerformClick()).Message()
        lEncore.Lancer("RECEPTION|JDUPONT")
        Assert.Equal({"Ce mail est déjà présent sous cette référence"}, lEncore.Messages)
        Assert.Single(Enregistrements("mails.txt"))
    End Sub

    <Fact>
    Public Sub UneRechercheSansResultatLeDitEtNeClasseRien()
        Selectionner("M1")
        Dim lPilote As New Pilote
        lPilote.Quand(Of AppMail.DialMail)(
            Sub(d)
                d.txtNom.Text = "MARTIN"
                d.btnRechercher.PerformClick()
                Assert.Equal(0, d.ListBox1.Items.Count)
                d.btnFermer.PerformClick()
            End Sub).Message()
        lPilote.Lancer("RECEPTION|JDUPONT")

        Assert.Equal({"Aucun résultat"}, lPilote.Messages)
        ' A search without a match must write nothing: the file server folder stays empty and the
        ' mail stays in Outlook.
        Assert.False(Directory.EnumerateFileSystemEntries(Fichiers).Any())
        Assert.False(Supprime("M1"))
    End Sub

    ''' <summary>SPDC... : « modèle 1 » d'abord ; oui, et les pièces jointes du mail vont à MODELE1_ATRAITER.</summary>
    <Fact>
    Public Sub SpdcProposeLeModele1QuiEnvoieLesPiecesJointes()
        Selectionner("M1")
        ' The form is created through SurLeFilUI so that it lives on the same STA thread as every
        ' form the run opens.
        SurLeFilUI(Sub() AppMail.ModReceptionMail.gRaoTermo = New AppMail.FormTermo)
        Dim lPilote = New Pilote().Message(DialogResult.Yes)
        ' An SPDC user argument leads to the model 1 question. Answering Yes copies all three
        ' attachments of the single selected mail to MODELE1_ATRAITER.
        lPilote.Lancer("RECEPTION|SPDC0042")

        Assert.Equal({"souhaitez vous intégrer ce mail en tant que modèle 1 ?"}, lPilote.Messages)
        Dim lZone As String = Path.Combine(Fichiers, "_1_modele", "Pelvimex", "MODELE1_ATRAITER")
        Assert.Equal({"compromis.pdf", "image001.png", "notes.txt"}, Directory.GetFiles(lZone).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal))
        ' Here the marker goes before the subject, unlike the suffix used by the dialog path.
        Assert.Equal("--MODELE 1 intégré manuellement dans Authentic--Compromis Dupont", Lire("M1").Subject)
    End Sub

    <Fact>
    Public Sub LeModele1DemandeUnSeulMail()
        Selectionner("M1", "M2")
        ' There are two message steps: the question, answered Yes, then the refusal, acknowledged
        ' with OK.
        Dim lPilote = New Pilote().Message(DialogResult.Yes).Message()
        lPilote.Lancer("RECEPTION|SPDC0042")

        Assert.Equal("merci de sélectionner un et un seul mail", lPilote.Messages(1))
        ' The refusal comes before any copy, so the model folder is never created.
        Assert.False(Directory.Exists(Path.Combine(Fichiers, "_1_modele")))
    End Sub

End Class
