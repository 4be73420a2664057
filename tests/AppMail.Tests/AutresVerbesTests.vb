''' <summary>RECEPTIONAUTOMOD1, IMPORT, le passage à SynchroMail.exe, et le libellé d'un mail.</summary>
Public Class AutresVerbesTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Vider resets the mailbox, the server and the
    ''' journal before every test.
    ''' </summary>
    Public Sub New()
        Vider()
    End Sub

    <Fact>
    Public Sub ReceptionAutoMod1EnvoieLesPiecesJointesDuMailEtMarqueSonObjet()
        ' The trailing arguments come as name/content pairs, giving mail X9 two attachments.
        Mail("X9", "Modèle 1 SPDC", "02/02/2024 09:00:00", "m1.pdf", "PDF m1", "m1.xml", "<modele/>")
        ' The form that the verb expects is assigned before the verb runs.
        SurLeFilUI(Sub() AppMail.ModReceptionMail.gRaoTermo = New AppMail.FormTermo)
        Call New Pilote().Lancer("RECEPTIONAUTOMOD1|X9")

        Dim lZone As String = Path.Combine(Fichiers, "_1_modele", "Pelvimex", "MODELE1_ATRAITER")
        Assert.Equal("PDF m1", File.ReadAllText(Path.Combine(lZone, "m1.pdf")))
        Assert.Equal("<modele/>", File.ReadAllText(Path.Combine(lZone, "m1.xml")))
        ' The subject keeps its original text behind the added prefix.
        Assert.Equal("--MODELE 1 intégré auto dans Authentic--Modèle 1 SPDC", Lire("X9").Subject)
    End Sub

    <Fact>
    Public Sub ReceptionAutoMod1SansPieceJointeNeFaitRien()
        Mail("X0", "Sans pièce", "02/02/2024 09:00:00")
        ' The single message box raised by the verb is checked below through lPilote.Messages.
        Dim lPilote = New Pilote().Message()
        lPilote.Lancer("RECEPTIONAUTOMOD1|X0")

        Assert.Equal({"Option impossible, pas de pièce jointe !"}, lPilote.Messages)
        Assert.Equal("Sans pièce", Lire("X0").Subject)
        ' Vider deleted and recreated Fichiers, so a missing _1_modele shows that nothing was
        ' written.
        Assert.False(Directory.Exists(Path.Combine(Fichiers, "_1_modele")))
    End Sub

    <Fact>
    Public Sub ImportDeposeLeFichierDansLaZoneImport()
        ' A name with a space and an accented letter checks that such paths reach the import zone
        ' intact.
        File.WriteAllText(Local & "Fichiers\export clients é.csv", "nom;prenom")
        File.WriteAllText(Local & "Fichiers\actes.xml", "<actes/>")
        Call New Pilote().Lancer("IMPORT|" & Local & "Fichiers\export clients é.csv")
        Call New Pilote().Lancer("IMPORT|" & Local & "Fichiers\actes.xml")
        ' An empty path must add nothing: the assertion below expects exactly two files.
        Call New Pilote().Lancer("IMPORT|")

        Dim lImport As String = Path.Combine(Fichiers, "ZONE_IMPORT", "Client", "Import")
        ' An ordinal sort gives a fixed order, and "actes.xml" comes before "export clients é.csv"
        ' because 'a' < 'e'.
        Assert.Equal({"actes.xml", "export clients é.csv"}, Directory.GetFiles(lImport).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal))
        Assert.Equal("nom;prenom", File.ReadAllText(Path.Combine(lImport, "export clients é.csv")))
    End Sub

    ''' <summary>Quand le portail a la nouvelle interface, et toujours pour SAUVEGARDEENVOI, SynchroMail.exe reçoit la ligne.</summary>
    <Fact>
    Public Sub SynchroMailRecoitLaLigneDArguments()
        Mail("M1", "Compromis", "31/01/2024 10:20:30")
        ' SAUVEGARDEENVOI goes to SynchroMail even without the flag file. Lances(1) waits until
        ' the journal holds that first line.
        Call New Pilote().Lancer("SAUVEGARDEENVOI|M1|502")
        Lances(1)
        Dim lDrapeau As String = Path.Combine(Run, "server", "rest_mail", "nouvelleInterface.txt")
        ' The flag file makes RECEPTION and ENVOI go to SynchroMail too. Finally deletes it so
        ' that later tests see the old interface.
        File.WriteAllText(lDrapeau, "1")
        Try
            Call New Pilote().Lancer("RECEPTION|JDUPONT")
            Lances(2)
            Call New Pilote().Lancer("ENVOI|a@notaires.fr|/tmp/absent.pdf")
        Finally
            File.Delete(lDrapeau)
        End Try

        Assert.Equal({"SynchroMail" & vbTab & "SAUVEGARDEENVOI|M1|502", "SynchroMail" & vbTab & "RECEPTION|JDUPONT", "SynchroMail" & vbTab & "ENVOI|a@notaires.fr|/tmp/absent.pdf"}, Lances(3))
        ' Nothing was sent from the mailbox, so ENVOI was only passed on, even with an absent
        ' attachment.
        Assert.Empty(Envoyes())
    End Sub

    ''' <summary>Le libellé d'un mail : au plus 200 caractères, sans . % &amp; / * \.</summary>
    <Fact>
    Public Sub LeLibelleDUnMailRefuseLesLongueursEtLesCaracteresInterdits()
        Dim lPilote As New Pilote
        lPilote.Quand(Of AppMail.FenChoixLibelleEmail)(
            Sub(f)
                ' One value is 201 characters long, and one holds each forbidden character . % & /
                ' * \. The form must stay open after each of these seven.
                For Each lRefuse In {New String("a"c, 201), "Vente 12.5", "50%", "A & B", "1/2", "x*", "c:\x"}
                    f.TextBox1.Text = lRefuse
                    f.Valider.PerformClick()
                    Assert.True(f.Visible)
                Next
                ' Exactly 200 characters is the longest label accepted, and it closes the form.
                f.TextBox1.Text = New String("b"c, 200)
                f.Valider.PerformClick()
            End Sub)
        ' Seven Message calls, one for each of the seven rejections above.
        For i As Integer = 1 To 7
            lPilote.Message()
        Next
        Dim lLigne As AppMail.ucMailEtFichierJoint = Nothing
        lPilote.Executer(Sub()
                             lLigne = New AppMail.ucMailEtFichierJoint
                             lLigne.lblMail.Text = "Objet d'origine"
                             ' The click opens FenChoixLibelleEmail, which the handler given to
                             ' Quand drives.
                             Cliquer(lLigne.btnChgtObjet)
                         End Sub)

        Assert.Contains("200 caractères", lPilote.Messages(0))
        ' The first message is about length; the other six concern the forbidden characters.
        Assert.All(lPilote.Messages.Skip(1), Sub(m) Assert.Contains("ne doit pas contenir", m))
        Assert.Equal(New String("b"c, 200), lLigne.lblMail.Text)
    End Sub

End Class
