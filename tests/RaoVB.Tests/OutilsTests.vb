Imports System.Security.Cryptography
Imports System.Threading

''' <summary>
''' Outlook (OUTLOOK, MAIL), les documents du poste (OPENDOCWORD, OPENDOCWORDPAD, OPENDOCNOTEPAD), la
''' fenêtre bloquée (FILTREDOC), la reprise après incident (CRASH, CRASHCOPIE) et les outils (MOULECLAUSE,
''' BIBLEMANGUSTA, MD5, TEST, ASPOSE).
''' </summary>
Public Class OutilsTests

    Private Const Fichiers As String = Local & "Fichiers\"
    Private Const AdresseOutlook As String = Local & "exe\OUTLOOKADDR.txt"
    Private ReadOnly Outlook As String = Path.Combine(Run, "outlook")
    Private ReadOnly SousDossier As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier12", "Sous3")

    ''' <summary>
    ''' xUnit creates a new instance for every test, so this constructor resets shared state before
    ''' each one: the example, the current directory, the Outlook tree, OUTLOOKADDR.txt and the
    ''' local Fichiers folder.
    ''' </summary>
    Public Sub New()
        PoserExemple()
        ' RaoVB tourne depuis le dossier d'exécution, comme ./start le lance : les programmes qu'il appelle par leur seul nom y sont.
        Directory.SetCurrentDirectory(Run)
        ' The whole tree is removed, including displayed.txt and every mailbox from an earlier
        ' test, so Affiches and the Single assertions see only what the current test produced.
        If Directory.Exists(Outlook) Then Directory.Delete(Outlook, True)
        File.Delete(AdresseOutlook)
        Directory.CreateDirectory(Fichiers)
        For Each lFichier In Directory.GetFiles(Fichiers)
            ' serveurAuthentic.cfg is kept. Every other file is deleted so that leftovers such as
            ' Fparam1234.txt or a SAV_ copy cannot change the outcome of the crash tests.
            If Path.GetFileName(lFichier) <> "serveurAuthentic.cfg" Then File.Delete(lFichier)
        Next
    End Sub

    ''' <summary>Un dossier (Calendar, Inbox, Tasks) de la boîte partagée, vide.</summary>
    Private Function Boite(ByVal pAdresse As String, ByVal pDossier As String) As String
        ' CreateDirectory also creates the mailbox folder above, or returns the existing folder.
        ' FullName gives the absolute path the tests then write into.
        Return Directory.CreateDirectory(Path.Combine(Outlook, pAdresse, pDossier)).FullName
    End Function

    Private Function Affiches() As String()
        ' Each line is one item RaoVB displayed, written as mailbox/folder/item. The file is
        ' absent when nothing was shown, so the failure test checks File.Exists instead of calling
        ' this.
        Return File.ReadAllLines(Path.Combine(Outlook, "displayed.txt"))
    End Function

    <Fact>
    Public Sub OutlookCreeUnRendezVousAuxCodesDuDossier()
        Dim lAgenda As String = Boite("etude@notaire.fr", "Calendar")
        ' The form lists both user fields with empty values, and the test expects RaoVB to fill
        ' them from the command.
        File.WriteAllText(Path.Combine(lAgenda, "form.txt"), "User.CodeDossier: " & vbLf & "User.CodeClient: " & vbLf)

        ' The fields as used here are: mailbox, item kind 1 (Calendar), "nouveau" for a new item,
        ' then the file code, the client code and a final flag.
        Assert.Equal(0, New Pilote().Lancer("OUTLOOK|etude@notaire.fr|1|nouveau|D2024-12|CLI-7|1"))

        Dim lRdv As String = Assert.Single(Directory.GetDirectories(lAgenda))
        ' TakeWhile stops at the first blank line, so only the field header of appointment.txt is
        ' compared, whatever body follows it.
        Assert.Equal({"User.CodeDossier: D2024-12", "User.CodeClient: CLI-7"}, File.ReadAllLines(Path.Combine(lRdv, "appointment.txt")).TakeWhile(Function(l) l <> ""))
        ' The displayed path names the new appointment folder, which shows the item was opened and
        ' not only saved.
        Assert.Equal({"etude@notaire.fr/Calendar/" & Path.GetFileName(lRdv)}, Affiches())
    End Sub

    <Fact>
    Public Sub OutlookCreeLaTacheDansLaBoiteDeOUTLOOKADDR()
        ' Both mailboxes get a Tasks folder so the test can tell which one was used. Kind 3
        ' targets Tasks, and the address read from OUTLOOKADDR.txt takes the place of the one in
        ' the command.
        File.WriteAllText(AdresseOutlook, "secretariat@notaire.fr")
        Dim lTaches As String = Boite("secretariat@notaire.fr", "Tasks")
        Boite("etude@notaire.fr", "Tasks")

        Assert.Equal(0, New Pilote().Lancer("OUTLOOK|etude@notaire.fr|3|nouveau|D2024-12|CLI-7|1"))

        Dim lTache As String = Assert.Single(Directory.GetDirectories(lTaches))
        Assert.True(File.Exists(Path.Combine(lTache, "task.txt")))
        Assert.Equal({"secretariat@notaire.fr/Tasks/" & Path.GetFileName(lTache)}, Affiches())
    End Sub

    <Fact>
    Public Sub OutlookOuvreLeMailDeLIdentifiantEnBase64()
        Dim lReception As String = Boite("etude@notaire.fr", "Inbox")
        ' Two messages whose folder names are hex identifiers, so picking the first one by chance
        ' is not enough to pass.
        For Each lId In {"00000000AAAA0001", "00000000AAAA0002"}
            Directory.CreateDirectory(Path.Combine(lReception, lId))
            File.WriteAllText(Path.Combine(lReception, lId, "mail.txt"), "Subject: " & lId & vbLf & vbLf)
        Next
        ' These eight bytes written in hex read 00000000AAAA0001, the first folder's name. RaoVB
        ' must therefore decode the Base64 identifier and match it against the item id.
        Dim lId64 As String = Convert.ToBase64String({0, 0, 0, 0, &HAA, &HAA, 0, 1})

        ' Kind 2 targets the Inbox. The trailing fields stay empty because the mail already
        ' exists.
        Assert.Equal(0, New Pilote().Lancer("OUTLOOK|etude@notaire.fr|2|" & lId64 & "|||"))

        Assert.Equal({"etude@notaire.fr/Inbox/00000000AAAA0001"}, Affiches())
    End Sub

    <Fact>
    Public Sub OutlookSansIdentifiantAfficheLeDossier()
        Boite("etude@notaire.fr", "Calendar")
        ' With an empty identifier field, the folder itself is displayed, so the line has no item
        ' part.
        Assert.Equal(0, New Pilote().Lancer("OUTLOOK|etude@notaire.fr|1||||"))
        Assert.Equal({"etude@notaire.fr/Calendar"}, Affiches())
    End Sub

    <Fact>
    Public Sub OutlookSurUneBoiteInconnueAfficheLErreurEtRendUn()
        ' The pilot returned here collects the texts of the messages RaoVB shows in Messages,
        ' which is read below.
        Dim lPilote = New Pilote().Message()
        ' No folder exists for this mailbox, so the lookup fails. The command returns 1, and the
        ' message starts with the error text of the mail store.
        Assert.Equal(1, lPilote.Lancer("OUTLOOK|inconnu@notaire.fr|1|nouveau|D1|C1|1"))
        Assert.StartsWith("The operation failed. An object could not be found.", Assert.Single(lPilote.Messages))
        ' A failed lookup displays nothing.
        Assert.False(File.Exists(Path.Combine(Outlook, "displayed.txt")))
    End Sub

    <Fact>
    Public Sub MailOuvreUnNouveauMessage()
        ' The fields are the sender mailbox, the recipient and the subject. The new message is
        ' placed in Outbox at the root of the store, not under the mailbox folder.
        Assert.Equal(0, New Pilote().Lancer("MAIL|etude@notaire.fr|client@exemple.fr|Votre acte de vente"))

        Dim lMail As String = Assert.Single(Directory.GetDirectories(Path.Combine(Outlook, "Outbox")))
        Dim lLignes = File.ReadAllLines(Path.Combine(lMail, "mail.txt"))
        Assert.Contains("To: client@exemple.fr", lLignes)
        Assert.Contains("Subject: Votre acte de vente", lLignes)
        Assert.Equal({"Outbox/" & Path.GetFileName(lMail)}, Affiches())
    End Sub

    <Fact>
    Public Sub LesDocumentsDuPosteSOuvrentDansLeurProgramme()
        ' Each program started by RaoVB adds one line to this log: its name and its argument,
        ' separated by a tab.
        Dim lJournal As String = Path.Combine(Run, "programmes.log")
        File.Delete(lJournal)
        ' An existing note checks that Notepad opens it without rewriting it. The .doc and .rtf
        ' files do not exist yet.
        File.WriteAllText(Fichiers & "Note existante.txt", "déjà écrit")

        ' Each of these three commands returns 1 once its program has been started.
        Assert.Equal(1, New Pilote().Lancer("OPENDOCWORD|" & Fichiers & "Nouveau.doc"))
        Assert.Equal(1, New Pilote().Lancer("OPENDOCWORDPAD|" & Fichiers & "Nouveau.rtf"))
        Assert.Equal(1, New Pilote().Lancer("OPENDOCNOTEPAD|" & Fichiers & "Note existante.txt"))

        ' Les programmes tournent à côté de RaoVB : leurs lignes arrivent dans le journal quand ils démarrent.
        For i As Integer = 1 To 300
            ' The loop polls up to 300 times at 100 ms, about 30 seconds, for three lines. The
            ' assertion below still fails if fewer lines arrived.
            If File.Exists(lJournal) AndAlso File.ReadAllLines(lJournal).Length >= 3 Then Exit For
            Thread.Sleep(100)
        Next
        ' The programs start independently, so the order of the log lines is not fixed. Sorting
        ' gives Notepad, Winword, Wordpad.
        Assert.Equal({"Notepad" & vbTab & Fichiers & "Note existante.txt", "Winword" & vbTab & Fichiers & "Nouveau.doc", "Wordpad" & vbTab & Fichiers & "Nouveau.rtf"}, File.ReadAllLines(lJournal).OrderBy(Function(l) l))
        ' The missing documents are created empty before being handed to their programs, while the
        ' existing note keeps its text.
        Assert.Equal(0, New FileInfo(Fichiers & "Nouveau.doc").Length)
        Assert.Equal(0, New FileInfo(Fichiers & "Nouveau.rtf").Length)
        Assert.Equal("déjà écrit", File.ReadAllText(Fichiers & "Note existante.txt"))
    End Sub

    ''' <summary>
    ''' Une copie de RaoVB restée bloquée devant son message « RaoVB Ok » (une fenêtre « RaoVB ») :
    ''' FILTREDOC la trouve par son titre, et Oui la termine.
    ''' </summary>
    <Fact>
    Public Sub FiltreDocTermineLeProcessusDeLaFenetre()
        ' Windows of this process titled RaoVB are counted as well, so the count is taken before
        ' starting the copy and the copy shows up as an increase.
        Dim lAvant As Integer = FenetresRaoVB()
        Dim lCopie As Process = CopieEnCours()
        Try
            ' Waits up to about 30 seconds for the copy's window to appear.
            For i As Integer = 1 To 300
                If FenetresRaoVB() > lAvant Then Exit For
                Thread.Sleep(100)
            Next
            ' Yes answers the question FILTREDOC asks once it finds the window, and chooses to
            ' kill the process outright.
            Dim lPilote = New Pilote().Message(DialogResult.Yes)

            ' The fifth field is the window title searched for. When a window matches, the command
            ' returns 1.
            Assert.Equal(1, lPilote.Lancer("FILTREDOC||||RaoVB"))

            Assert.Equal({"Cliquer sur le bouton ""Oui"" pour tuer immédiatement le processus," & vbCrLf & "ou sur le bouton ""Non"" pour tenter tout de même de forcer la fermeture (non conseillé)."}, lPilote.Messages)
            ' WaitForExit confirms that the copy really ended, not just that the question was
            ' asked.
            Assert.True(lCopie.WaitForExit(10000))
        Finally
            ' If an assertion failed first, the copy is killed here so that its window cannot
            ' inflate the RaoVB count of a later test.
            If Not lCopie.HasExited Then lCopie.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub FiltreDocSansFenetreDeCeTitreRendZero()
        ' No window has this title, so the command returns 0 and asks nothing.
        Assert.Equal(0, New Pilote().Lancer("FILTREDOC||||Fenêtre inexistante"))
    End Sub

    ''' <summary>Les fenêtres titrées « RaoVB » de l'écran (celles de ce processus comprises).</summary>
    Private Shared Function FenetresRaoVB() As Integer
        ' The list starts as Nothing and getWindowList assigns it through its ByRef parameter,
        ' filling it with window titles.
        Dim lFenetres As ArrayList = Nothing
        RaoVB.ModWindows.getWindowList(lFenetres)
        ' Only titles exactly equal to RaoVB count; titles that merely contain it do not.
        Return lFenetres.Cast(Of String)().Count(Function(t) t = "RaoVB")
    End Function

    ''' <summary>Ce qu'une rédaction interrompue laisse sur le poste : Fparam1234.txt, les réponses, les variables, les clauses et l'acte.</summary>
    Private Sub PosteApresIncident()
        ' Fparam1234.txt is a copy of the installed Fparam.txt, kept under the act number. After
        ' CRASH it is expected to become the current Fparam.txt.
        File.Copy(Path.Combine(Run, "..", "009_RaoVB", "install", "Pelvimex", "Authentic", "Fichiers", "Fparam.txt"), Fichiers & "Fparam1234.txt")
        For Each lNom In {"ROA_1234_DtChoix.txt", "ROA_1234_DtIndexa.txt", "ROA_1234_DtVar.txt", "Cla_1234.txt", "Cla_1234_Menu.txt"}
            File.WriteAllText(Fichiers & lNom, "rédigé avant l'incident : " & lNom, Latin1)
            ' The server copies are deleted so that finding them after the command proves they
            ' were transferred.
            File.Delete(Path.Combine(SousDossier, lNom))
        Next
        ' The act is written in Latin1, like the other files, so the server copy can be compared
        ' byte for byte.
        File.WriteAllText(Fichiers & "AC_1234.doc", "{\rtf1\ansi Acte 1234\par}", Latin1)
        File.Delete(Path.Combine(SousDossier, "AC_1234.doc"))
    End Sub

    <Fact>
    Public Sub CrashTransfereLaRedactionAuServeurApresAccord()
        PosteApresIncident()
        ' Le document d'effet relatif du bien 1 de la classe 1, encore sur le poste : sa copie du serveur est retirée.
        File.WriteAllText(Fichiers & "EFF1_IMM0001.1.rtf", "{\rtf1 effet}")
        ' The file is written both locally and on the server, so its absence on the server
        ' afterwards shows that CRASH removed it.
        File.WriteAllText(Path.Combine(SousDossier, "EFF1_IMM0001.1.rtf"), "{\rtf1 effet}")
        Dim lPilote = New Pilote().Message(DialogResult.Yes)

        ' CRASH returns 0 whether or not the user agrees; CrashRefuseNeTransfereRien also expects
        ' 0.
        Assert.Equal(0, lPilote.Lancer("CRASH|AC_1234.doc"))

        Assert.Equal({"Une anomalie a été détectée pendant" & vbCrLf & "l'enregistrement de votre document." & vbCrLf & "Voulez-vous transférer celui-ci sur le serveur ?"}, lPilote.Messages)
        For Each lNom In {"ROA_1234_DtChoix.txt", "ROA_1234_DtIndexa.txt", "ROA_1234_DtVar.txt", "Cla_1234.txt", "Cla_1234_Menu.txt"}
            Assert.Equal("rédigé avant l'incident : " & lNom, File.ReadAllText(Path.Combine(SousDossier, lNom), Latin1))
        Next
        Assert.Equal("{\rtf1\ansi Acte 1234\par}", File.ReadAllText(Path.Combine(SousDossier, "AC_1234.doc"), Latin1))
        Assert.False(File.Exists(Path.Combine(SousDossier, "EFF1_IMM0001.1.rtf")))
        ' After the transfer, Fparam.txt in Fichiers has the same content as Fparam1234.txt, so
        ' the act's saved parameters become the current ones.
        Assert.Equal(File.ReadAllText(Fichiers & "Fparam1234.txt"), File.ReadAllText(Fichiers & "Fparam.txt"))
    End Sub

    <Fact>
    Public Sub CrashRefuseNeTransfereRien()
        PosteApresIncident()
        ' With No, the command still returns 0 but nothing reaches the server.
        Assert.Equal(0, New Pilote().Message(DialogResult.No).Lancer("CRASH|AC_1234.doc"))
        Assert.False(File.Exists(Path.Combine(SousDossier, "ROA_1234_DtChoix.txt")))
        Assert.False(File.Exists(Path.Combine(SousDossier, "AC_1234.doc")))
    End Sub

    <Fact>
    Public Sub CrashCopieEnvoieLActeSansDemander()
        PosteApresIncident()
        ' No answer is queued, yet the files still reach the server, so CRASHCOPIE asks no
        ' question.
        Assert.Equal(0, New Pilote().Lancer("CRASHCOPIE|AC_1234.doc"))
        Assert.Equal("{\rtf1\ansi Acte 1234\par}", File.ReadAllText(Path.Combine(SousDossier, "AC_1234.doc"), Latin1))
        Assert.True(File.Exists(Path.Combine(SousDossier, "Cla_1234_Menu.txt")))
        ' No local SAV_ backup of the act is left behind.
        Assert.False(File.Exists(Fichiers & "SAV_AC_1234.doc"))
    End Sub

    <Fact>
    Public Sub CrashSansFparamDeLActeNeFaitRien()
        PosteApresIncident()
        ' Without the act's own Fparam file, nothing is copied and Fparam.txt is not created. The
        ' return value is still 0.
        File.Delete(Fichiers & "Fparam1234.txt")
        Assert.Equal(0, New Pilote().Lancer("CRASHCOPIE|AC_1234.doc"))
        Assert.False(File.Exists(Path.Combine(SousDossier, "AC_1234.doc")))
        Assert.False(File.Exists(Fichiers & "Fparam.txt"))
    End Sub

    <Fact>
    Public Sub MouleClauseMasqueLesVariablesEntreCrochets()
        ' MOULECLAUSE works on fixed paths: it reads D:\Bible\ADOS102.rtf and writes ADOS102_1.rtf
        ' next to it.
        Directory.CreateDirectory("D:\Bible")
        File.WriteAllText("D:\Bible\ADOS102.rtf", "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\pard{\b Le vendeur }{\i [NOM_VENDEUR]}{ demeurant }{[ADRESSE]}{ vend.}\par}", Latin1)
        ' The output is deleted first, so the read below can only see this run's result.
        File.Delete("D:\Bible\ADOS102_1.rtf")

        Assert.Equal(0, New Pilote().Lancer("MOULECLAUSE"))

        Dim lRtf As String = File.ReadAllText("D:\Bible\ADOS102_1.rtf", Latin1)
        ' Each bracketed variable keeps its text, but its group becomes hidden text (\v) with an
        ' insrsid tag and gains a line feed, and its former formatting such as \i is dropped. The
        ' surrounding groups are untouched.
        Assert.Equal("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\pard{\b Le vendeur }{\v\insrsid14317745 [NOM_VENDEUR]" & vbLf & "}{ demeurant }{\v\insrsid14317745 [ADRESSE]" & vbLf & "}{ vend.}\par}", lRtf)
    End Sub

    ''' <summary>
    ''' Une bible Mangusta de deux clauses (ADOS01 avec une variable « ### », ADOS02 avec un montant) :
    ''' un RTF par clause dans le dossier du même nom et le rapport des noms.
    ''' </summary>
    <Fact>
    Public Sub BibleMangustaDecoupeLesClauses()
        ' The paths are fixed. The Bible output folder next to the .doc is deleted so that the
        ' clause files checked below come from this run.
        Dim lBible As String = "C:\Partage\Mangusta\Bible.doc"
        Directory.CreateDirectory("C:\Partage\Mangusta")
        If Directory.Exists("C:\Partage\Mangusta\Bible") Then Directory.Delete("C:\Partage\Mangusta\Bible", True)
        ' Each clause starts at a \cf0\fs18 paragraph carrying its code, ADOS01 or ADOS02, and the
        ' Fin paragraph closes the last one. The variables sit between bookmarks: ### in the first
        ' clause, a #...# amount in the second.
        File.WriteAllText(lBible, "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fswiss Arial;}}{\colortbl;\red0\green0\blue0;\red0\green0\blue255;}{\stylesheet{\fs20\cf2\lang1036 Normal;}}" & vbCrLf &
                          "{\header \pard\plain {\fs18 Mangusta}\par}" & vbCrLf &
                          "\pard\plain {\cf0\fs18 x  ADOS01\~Vente}\par" & vbCrLf &
                          "\pard\plain {\fs20 Le vendeur {\*\bkmkstart V1}###{\*\bkmkend V1} vend.}\par" & vbCrLf &
                          "\pard\plain {\cf0\fs18 o  ADOS02\~Prix}\par" & vbCrLf &
                          "\pard\plain {\fs20 Prix : {\*\bkmkstart V2}#xxx xxx xxx.xx euros#{\*\bkmkend V2}}\par" & vbCrLf &
                          "\pard\plain {\cf0\fs18 Fin}\par}", Latin1)
        ' This handler acts on the BibleMangusta form: it sets the input file, clicks Valider,
        ' then closes the form.
        Dim lPilote = New Pilote().Quand(Of RaoVB.BibleMangusta)(Sub(f)
                                                                      f.tbFileIn.Text = lBible
                                                                      Cliquer(f.btnValider)
                                                                      f.Close()
                                                                  End Sub).Message()

        Assert.Equal(0, lPilote.Lancer("BIBLEMANGUSTA"))

        ' "Traitement terminé" is the only message shown.
        Assert.Equal({"Traitement terminé"}, lPilote.Messages)
        ' The report is named after the bible with _rapport, and has one line per clause, in
        ' order.
        Assert.Equal({"<C>[FICHIER:ADOS01]", "<C>[FICHIER:ADOS02]"}, File.ReadAllLines("C:\Partage\Mangusta\Bible_rapport.txt"))
        Dim lClause1 As String = File.ReadAllText("C:\Partage\Mangusta\Bible\ADOS01.rtf")
        ' Equal counts of opening and closing braces show that the extracted clause has balanced
        ' RTF groups.
        Assert.Equal(lClause1.Count(Function(c) c = "{"c), lClause1.Count(Function(c) c = "}"c))
        Assert.Contains("{\v [CLAUSE]}", lClause1)
        ' The ### variable becomes hidden text made of the clause code and a two-digit index, so
        ' the first variable of ADOS01 gives ADOS0101.
        Assert.Contains("{\v [ADOS0101]}", lClause1)
        Assert.Contains("Le vendeur", lClause1)
        ' The first clause stops at the next heading, so the price text is not included.
        Assert.DoesNotContain("Prix", lClause1)
        Dim lClause2 As String = File.ReadAllText("C:\Partage\Mangusta\Bible\ADOS02.rtf")
        ' The amount variable of ADOS02 is marked [*L…], unlike the plain form used for ###.
        Assert.Contains("[*LADOS0201]", lClause2)
        Assert.DoesNotContain("Le vendeur", lClause2)
    End Sub

    <Fact>
    Public Sub Md5AfficheLEmpreinteDuFichier()
        File.WriteAllText(Fichiers & "Empreinte.txt", "contenu à vérifier", Latin1)
        ' The expected value is the MD5 digest of the file's bytes, encoded in Base64 rather than
        ' hex.
        Dim lAttendu As String = Convert.ToBase64String(MD5.Create().ComputeHash(File.ReadAllBytes(Fichiers & "Empreinte.txt")))
        Dim lPilote = New Pilote().Message()

        Assert.Equal(0, lPilote.Lancer("MD5|" & Fichiers & "Empreinte.txt"))

        ' The digest is the only message shown.
        Assert.Equal({lAttendu}, lPilote.Messages)
    End Sub

    ''' <summary>L'acte de l'exemple, ses variables tenues sur le serveur dans VarActe_2121.txt : pVariables.</summary>
    Private Sub ActeAvecVariables(ByVal pVariables As String)
        ' The file is read and written back in Latin1 so that the accents in Fparam survive the
        ' Replace.
        Dim lParam As String = File.ReadAllText(Path.Combine(Run, "..", "009_RaoVB", "install", "Pelvimex", "Authentic", "Fichiers", "Fparam.txt"), Latin1)
        ' Replacing the variables file name makes the act read its variables from
        ' VarActe_2121.txt.
        File.WriteAllText(Fichiers & "Fparam.txt", lParam.Replace("VarActe_1234.txt", "VarActe_2121.txt"), Latin1)
        File.WriteAllText(Path.Combine(SousDossier, "VarActe_2121.txt"), pVariables, Latin1)
    End Sub

    <Fact>
    Public Sub TestExporteEtRelitLActe()
        ' Ni partie ni bien : les nombres que l'export lit, V_11 à V_29, à zéro.
        ActeAvecVariables(String.Concat(Enumerable.Range(11, 19).Select(Function(n) "<V_" & n & ".1>0</V_" & n & ".1>" & vbLf)))
        Assert.Equal(0, New Pilote().Lancer("TEST"))
        ' A successful export writes Acte+.xml into Fichiers.
        Assert.True(File.Exists(Fichiers & "Acte+.xml"))
    End Sub

    <Fact>
    Public Sub TestRendUnQuandLActeNeSExportePas()
        ' With an empty variables file the export fails and TEST returns 1.
        ActeAvecVariables("")
        Assert.Equal(1, New Pilote().Lancer("TEST"))
    End Sub

    <Fact>
    Public Sub AsposeEcritTestAspose()
        Assert.Equal(0, New Pilote().Lancer("ASPOSE"))
        ' TestAspose.doc is written into Fichiers with the sample text in it.
        Assert.Contains("Hello World!", File.ReadAllText(Fichiers & "TestAspose.doc"))
    End Sub

End Class
