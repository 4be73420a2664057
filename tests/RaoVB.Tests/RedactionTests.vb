Imports System.Reflection

''' <summary>
''' La rédaction d'un acte (RAO, MOD, RAOMICEN, DIV, DP, DV) sur l'acte d'exemple 1234 : le
''' questionnaire de la fenêtre de rédaction, le document dans Word, l'envoi au serveur.
''' </summary>
Public Class RedactionTests

    Private Const Fichiers As String = Local & "Fichiers\"
    Private ReadOnly mSousDossier As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier12", "Sous3")

    Public Sub New()
        PoserExemple()
        ' L'acte tel que le portail le donne : Fparam.txt, rien de rédigé sur le poste ni au serveur.
        For Each lFichier In Directory.GetFiles(mSousDossier)
            If Path.GetFileName(lFichier) <> "VarActe_1234.txt" Then File.Delete(lFichier)
        Next
        NouveauLancement()
    End Sub

    ''' <summary>Le poste tel que le portail le laisse à chaque lancement : Fparam.txt seul dans Fichiers.</summary>
    Private Sub NouveauLancement()
        For Each lFichier In Directory.GetFiles(Fichiers)
            If Path.GetFileName(lFichier) <> "serveurAuthentic.cfg" Then File.Delete(lFichier)
        Next
        File.Copy(Path.Combine(Run, "..", "009_RaoVB", "install", "Pelvimex", "Authentic", "Fichiers", "Fparam.txt"), Fichiers & "Fparam.txt")
        ' RaoVB lancé comme ./start le lance, depuis le dossier d'exécution (cmd.exe y est) ; une seule rédaction faite par processus.
        Directory.SetCurrentDirectory(Run)
        RaoVB.ModNewRao.gNewRaoDejaFaite = 0
        RaoVB.ModCtrl.gIsActeSigne = 0
        RaoVB.ModMain.gMicen = False
        ' La fenêtre de rédaction de chaque processus RaoVB : son chargement choisit l'onglet de départ.
        SurLeFilUI(Sub()
                       RaoVB.ModMain.gwNewRao.Dispose()
                       RaoVB.ModMain.gwNewRao = New RaoVB.FenNewRao()
                   End Sub)
        File.Delete(Local & "exe\Blocage.txt")
        For Each lFichier In {"WordToRao.txt", "RaoVbArg.txt", "BloqueDIV.txt", "BloqueDP.txt", "BloqueDV.txt"}
            File.Delete(Local & "exe\Evt\" & lFichier)
        Next
    End Sub

    ''' <summary>
    ''' RAO : le questionnaire de l'acte, la réponse changée en revenant en arrière, la variable
    ''' modifiée dans l'onglet Variables, l'enregistrement puis la fermeture de l'acte dans Word.
    ''' </summary>
    <Fact>
    Public Sub RaoRepondChangeUneReponseEtEnvoieLActe()
        Dim lQuestions As New List(Of String)
        Dim lMessages As New List(Of String)
        Dim lFen As RaoVB.FenNewRao = Nothing
        Dim lGestes As New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub() Cliquer(lFen.btnOngletModification)) _
               .Apres(Function() EnAttente(lFen, "Vendeur"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() EnAttente(lFen, "Situation de famille"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() EnAttente(lFen, "Acquéreur"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() EnAttente(lFen, "achète-t-il seul"), Sub() Repondre(lFen, lQuestions, Keys.D2)) _
               .Apres(Function() EnAttente(lFen, "Nature de l'immeuble"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() EnAttente(lFen, "Mode de paiement"), Sub() Repondre(lFen, lQuestions, Keys.D2)) _
               .Apres(Function() EnAttente(lFen, "Garantie du prêt"), Sub()
                                                                          lQuestions.Add(lFen.OngletRaoModif1.Question.Text)
                                                                          Cliquer(lFen.OngletRaoModif1.btnPrecedent)
                                                                      End Sub) _
               .Apres(Function() EnAttente(lFen, "Mode de paiement"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() RaoVB.ModNewRao.gNewRaoDejaFaite = 1 AndAlso RaoVB.ModNewRao.gNewEnAttenteReponse,
                      Sub()
                          Cliquer(lFen.btnOngletVariables)
                          Dim lPrix As ListViewItem = lFen.OngletVar1.lvListeVariables.Items.Cast(Of ListViewItem).First(Function(i) i.Text = ":V_1.1")
                          lPrix.Selected = True
                          lFen.OngletVar1.tbTexteVariable.Text = "300 000,00 EUR"
                          Cliquer(lFen.OngletVar1.btnValider)
                          Cliquer(lFen.OngletRaoModif1.btnSauvegarder)
                      End Sub) _
               .Apres(Function() Not RaoVB.ModMain.gRedactionEnCours, Sub() RaoVB.ModMain.gActe0Doc.Close())
        Dim lPilote = New Pilote().Quand(Of RaoVB.FenNewRao)(Sub(f)
                                                               lFen = f
                                                               lGestes.Demarrer()
                                                           End Sub)
        MsgRao(lPilote, lMessages)

        Assert.Equal(0, lPilote.Lancer("RAO|"))

        Assert.Equal({"Sélection : Vendeur | N1 : DUPONT Jean",
                      "Situation de famille du vendeur ? | O1 : Célibataire / O2 : Marié",
                      "Sélection : Acquéreur | N1 : MARTIN Paul et MARTIN Marie",
                      "L'acquéreur achète-t-il seul ? | O1 : Seul / O2 : Avec son conjoint",
                      "Nature de l'immeuble ? | O1 : Maison / O2 : Appartement",
                      "Mode de paiement du prix ? | O1 : Comptant / O2 : Au moyen d'un prêt",
                      "Garantie du prêt ?",
                      "Mode de paiement du prix ? | O1 : Comptant / O2 : Au moyen d'un prêt"}, lQuestions)
        Assert.Equal({"Désirez-vous enregistrer les modifications" & vbCrLf & "apportées au document ?"}, lMessages)
        Dim lActe As String = File.ReadAllText(Path.Combine(mSousDossier, "AC_1234.doc"), Latin1)
        ' Le prix payé comptant : plus de clause de prêt ni de garantie.
        Assert.Equal({"INDEXE1-1-.", "VEND01-1-/V/VID/VEND_CELIB", "INDEXE1-0-.", "INDEXE2-1-.", "ACQ01-1-/V/VID/ACQ_COUPLE", "INDEXE2-0-.",
                      "INDEXE3-1-.", "DESIG01-1-/V/VID/DESIGNATION", "DESIG01-1-/V/VID/DESIG_MAISON", "INDEXE3-0-.",
                      "PRIX01-0-/V/VID/PRIX", "PRIX01-0-/V/VID/PRIX_COMPTANT", "FIN01-0-/V/VID/CLOTURE"}, Text.RegularExpressions.Regex.Matches(lActe, "ADDIN (\S+)").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value))
        ' Les variables : leur valeur dans le champ qui les nomme, le prix tel que l'onglet Variables l'a changé.
        Assert.Matches("HYPERLINK "":1H_92\.1&[^}]*}}{\\fldrslt {\\fs24 Monsieur}", lActe)
        Assert.Matches("HYPERLINK "":V_1\.1""[^}]*}}{\\fldrslt {\\fs24 300 000,00 EUR}", lActe)
        Assert.Contains("Une maison d'habitation \'e0 Lyon", lActe)
        Assert.DoesNotContain("250 000", lActe)
        Assert.Equal({"MN=VEND01;PN=1;IX=1;RN=1;AU=0", "MN=ACQ01;PN=1;IX=1;RN=2;AU=0", "MN=DESIG01;PN=2;IX=1;RN=1;AU=0",
                      "MN=PRIX01;PN=3;IX=0;RN=1;AU=0", "MN=FIN01;PN=4;IX=0;RN=1;AU=1"}, File.ReadAllLines(Path.Combine(mSousDossier, "ROA_1234_DtChoix.txt")))
        Assert.Equal({"IC=1;IX=1;FL=1", "IC=2;IX=1;FL=1", "IC=3;IX=1;FL=1"}, File.ReadAllLines(Path.Combine(mSousDossier, "ROA_1234_DtIndexa.txt")).Skip(1))
        Assert.Contains("<2F_3.1>Marie</2F_3.1>", File.ReadAllText(Path.Combine(mSousDossier, "ROA_1234_DtVar.txt"), Latin1))
        Assert.StartsWith("Sortir" & vbTab, File.ReadAllLines(Local & "exe\Evt\RaoVbArg.txt")(0))
    End Sub

    ''' <summary>Un acte signé s'ouvre en lecture seule : sa fermeture n'envoie rien au serveur.</summary>
    <Fact>
    Public Sub UnActeSigneSOuvreEnLectureSeuleEtNEnvoieRien()
        File.WriteAllText(Path.Combine(mSousDossier, "AC_1234.doc"), "{\rtf1\ansi Acte sign\'e9.\par}", Latin1)
        Dim lMessages As New List(Of String)
        Dim lLectureSeule As Boolean
        Dim lGestes As New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub()
                                                       lLectureSeule = RaoVB.ModMain.gActe0Doc.ReadOnly
                                                       RaoVB.ModMain.gActe0Doc.Close()
                                                   End Sub)
        Dim lPilote = MsgRao(New Pilote(), lMessages).Quand(Of RaoVB.FenNewRao)(Sub(f) lGestes.Demarrer())

        Assert.Equal(0, lPilote.Lancer("RAO|15/03/2024"))

        Assert.Equal({"L'acte est signé en date du 15/03/2024," & vbCrLf & "pas de rédaction interactive possible."}, lMessages)
        Assert.True(lLectureSeule)
        Assert.Equal({"AC_1234.doc", "VarActe_1234.txt"}, Directory.GetFiles(mSousDossier).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal("{\rtf1\ansi Acte sign\'e9.\par}", File.ReadAllText(Path.Combine(mSousDossier, "AC_1234.doc"), Latin1))
    End Sub

    ''' <summary>
    ''' Avec le blocage des actes (exe\Blocage.txt), un acte qu'un autre poste tient (BL_AC_1234.xml
    ''' au serveur) n'est ouvert qu'en lecture seule, et son verrou reste.
    ''' </summary>
    <Fact>
    Public Sub UnActeBloqueParUnAutrePosteNEstOuvertQuEnLecture()
        File.WriteAllText(Local & "exe\Blocage.txt", "1")
        Dim lVerrou As String = "<?xml version=""1.0""?><UserGroup><User><Domaine>ETUDE</Domaine><Machine>POSTE2</Machine><Profil>CLERC</Profil><Libelle>Bureau 2</Libelle></User></UserGroup>"
        File.WriteAllText(Path.Combine(mSousDossier, "BL_AC_1234.xml"), lVerrou)
        Dim lMessages As New List(Of String)
        Dim lBloque As String = Nothing
        Dim lPilote = New Pilote().Quand(Of RaoVB.FenBlocageActe)(Sub(f)
                                                                     lBloque = f.lblUtilisateur.Text & " " & f.lblPoste.Text
                                                                     Cliquer(f.Button2)
                                                                 End Sub)
        Dim lGestes As New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub() RaoVB.ModMain.gActe0Doc.Close())
        MsgRao(lPilote, lMessages).Quand(Of RaoVB.FenNewRao)(Sub(f) lGestes.Demarrer())

        Assert.Equal(0, lPilote.Lancer("RAO|"))

        Assert.Equal("CLERC POSTE2", lBloque)
        Assert.Equal({"Acte en lecture seule," & vbCrLf & "pas de modification possible."}, lMessages)
        Assert.Equal(lVerrou, File.ReadAllText(Path.Combine(mSousDossier, "BL_AC_1234.xml")))
        Assert.False(File.Exists(Path.Combine(mSousDossier, "ROA_1234_DtChoix.txt")))
    End Sub

    ''' <summary>
    ''' DIV, DP, DV : la suite que Word demande (WordToRao.txt, comme le bouton du modèle l'écrit)
    ''' lance le programme du verbe, que le fichier Bloque tient jusqu'à la fin de la rédaction.
    ''' </summary>
    <Theory>
    <InlineData("DIV", "SUITEDIV", "CalculDivorce", "BloqueDIV.txt")>
    <InlineData("DP", "SUITEDP", "DonatPart", "BloqueDP.txt")>
    <InlineData("DV", "SUITEDV", "DonatVifs", "BloqueDV.txt")>
    Public Sub LaSuiteLanceLeProgrammeDuVerbe(ByVal pVerbe As String, ByVal pSuite As String, ByVal pProgramme As String, ByVal pBloque As String)
        Dim lJournal As String = Path.Combine(Run, "programmes.log")
        File.Delete(lJournal)
        Dim lBloque As Boolean
        Dim lGestes As New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub() File.WriteAllText(Local & "exe\Evt\WordToRao.txt", pSuite & vbCrLf & "AC_1234.doc")) _
               .Apres(Function() File.Exists(lJournal), Sub() lBloque = File.Exists(Local & "exe\Evt\" & pBloque)) _
               .Apres(Function() True, Sub() RaoVB.ModMain.gActe0Doc.Close())
        Dim lPilote = New Pilote().Quand(Of RaoVB.FenNewRao)(Sub(f) lGestes.Demarrer())
        MsgRao(lPilote, New List(Of String))

        Assert.Equal(0, lPilote.Lancer(pVerbe & "|"))

        Dim lLancement As String = Assert.Single(File.ReadAllLines(lJournal).Where(Function(l) Not l.StartsWith("cmd" & vbTab)))
        ' Le dossier de l'acte (ParamsDS), la Bible (F5), le sous-dossier (F8) et l'argument 1.
        Assert.Equal(pProgramme & vbTab & "/Pelvimex/Dossiers/container1/dossier12/DS|/Pelvimex/Programme/Bible|/Pelvimex/Dossiers/container1/dossier12/Sous3/|", lLancement)
        Assert.True(lBloque)
        Assert.False(File.Exists(Local & "exe\Evt\" & pBloque))
    End Sub

    ''' <summary>
    ''' DP : à l'entrée en rédaction, la clause tirée d'un fichier DPnn.txt que DonatPart a changé
    ''' depuis (son empreinte n'est plus celle de la ligne M5-DPnn du DtRep) quitte l'acte ; celle
    ''' dont le fichier n'a pas changé reste.
    ''' </summary>
    <Fact>
    Public Sub DPRetireLaClauseDUnFichierDPQuiNeCorrespondPlusASonEmpreinte()
        Dim lClause = Function(n As String) "{\field{\*\fldinst {\v ADDIN DON" & n & "-0-/I/INTDP" & n & "/INT_DP" & n & " \\* MERGEFORMAT }}{\fldrslt }}{\v \{INTDP" & n & ":INT_DP" & n & "\}}Donation " & n & ".\par "
        File.WriteAllText(Path.Combine(mSousDossier, "AC_1234.doc"), "{\rtf1\ansi " & lClause("01") & lClause("02") & "}", Latin1)
        File.WriteAllText(Fichiers & "DP01.txt", "[DON:LOT_1.001]" & vbCrLf)
        File.WriteAllText(Fichiers & "DP02.txt", "[DON:LOT_2.001]" & vbCrLf)
        Dim lEmpreinte As String = Convert.ToBase64String(Security.Cryptography.MD5.Create().ComputeHash(File.ReadAllBytes(Fichiers & "DP02.txt")))
        File.WriteAllText(Path.Combine(mSousDossier, "DtRep.txt"), "<M5-DP01.1>" & Convert.ToBase64String(New Byte(15) {}) & "</M5-DP01.1>" & vbCrLf &
                                                                   "<M5-DP02.1>" & lEmpreinte & "</M5-DP02.1>" & vbCrLf, Latin1)
        Dim lFen As RaoVB.FenNewRao = Nothing
        Dim lClauses As List(Of String) = Nothing
        Dim lGestes As New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub() Cliquer(lFen.btnOngletModification)) _
               .Apres(Function() EnAttente(lFen, "Vendeur"), Sub()
                                                                  lClauses = Clauses(RaoVB.ModMain.gActe0Doc)
                                                                  RaoVB.ModMain.gActe0Doc.Close()
                                                              End Sub)
        Dim lPilote = New Pilote().Quand(Of RaoVB.FenNewRao)(Sub(f)
                                                               lFen = f
                                                               lGestes.Demarrer()
                                                           End Sub)
        MsgRao(lPilote, New List(Of String))

        Assert.Equal(0, lPilote.Lancer("DP|"))

        Assert.Equal({"DON02-0-/I/INTDP02/INT_DP02"}, lClauses)
    End Sub

    ''' <summary>
    ''' Un acte rédigé en partie puis rouvert : l'onglet Rédaction liste chaque question et sa réponse,
    ''' et la rédaction reprise (son bouton Rédaction) pose la clause de la question suivante.
    ''' </summary>
    <Fact>
    Public Sub UnActeRouvertListeSesReponsesEtReprendSaRedaction()
        Dim lFen As RaoVB.FenNewRao = Nothing
        Dim lQuestions As New List(Of String)
        Dim lGestes As New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub() Cliquer(lFen.btnOngletModification)) _
               .Apres(Function() EnAttente(lFen, "Vendeur"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() EnAttente(lFen, "Situation de famille"), Sub() Repondre(lFen, lQuestions, Keys.D2)) _
               .Apres(Function() EnAttente(lFen, "Acquéreur"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() EnAttente(lFen, "achète-t-il seul"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() EnAttente(lFen, "Nature de l'immeuble"), Sub() RaoVB.ModMain.gActe0Doc.Close())
        Dim lPilote = New Pilote().Quand(Of RaoVB.FenNewRao)(Sub(f)
                                                               lFen = f
                                                               lGestes.Demarrer()
                                                           End Sub)
        Assert.Equal(0, MsgRao(lPilote, New List(Of String)).Lancer("RAO|"))

        NouveauLancement()
        Dim lListe As List(Of String) = Nothing
        Dim lMessages As New List(Of String)
        lGestes = New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub()
                                                       lListe = Reponses(lFen.OngletRaoVisu1).ToList()
                                                       Cliquer(lFen.OngletRaoVisu1.btnRedaction)
                                                   End Sub) _
               .Apres(Function() EnAttente(lFen, "Nature de l'immeuble"), Sub() Repondre(lFen, lQuestions, Keys.D1)) _
               .Apres(Function() EnAttente(lFen, "Mode de paiement"), Sub() RaoVB.ModMain.gActe0Doc.Close())
        lPilote = New Pilote().Quand(Of RaoVB.FenNewRao)(Sub(f)
                                                           lFen = f
                                                           lGestes.Demarrer()
                                                       End Sub)
        Assert.Equal(0, MsgRao(lPilote, lMessages).Lancer("RAO|"))

        Assert.Equal({"Situation de famille du vendeur ? | Marié", "L'acquéreur achète-t-il seul ? | Seul"}, lListe)
        Assert.Equal({"Désirez-vous enregistrer les modifications" & vbCrLf & "apportées au document ?"}, lMessages)
        Dim lActe As String = File.ReadAllText(Path.Combine(mSousDossier, "AC_1234.doc"), Latin1)
        Assert.Contains("ADDIN DESIG01-1-/V/VID/DESIG_MAISON", lActe)
        Assert.Contains("ADDIN INDEXE1-0-", lActe)
        Assert.Contains("ADDIN INDEXE2-0-", lActe)
        Assert.Contains("MN=DESIG01;PN=2;IX=1;RN=1;AU=0", File.ReadAllLines(Path.Combine(mSousDossier, "ROA_1234_DtChoix.txt")))
    End Sub

    ''' <summary>
    ''' DP : DonatPart fermé sans résultat (pas de DP01.txt), la clause vide de la donation entre
    ''' dans l'acte sous le champ de son menu, sans message, et l'acte et le DtChoix s'accordent.
    ''' </summary>
    <Fact>
    Public Sub DPSansResultatDeDonatPartPoseLaClauseVideSousSonMenu()
        File.WriteAllText(Path.Combine(Serveur, "fichiers", "ZONE_PROGRAMME", "Arbor", "VID.txt"),
                          "PARTIE|Donation" & vbCrLf & "MENU|DON01|Donation-partage ?" & vbCrLf & "  REP|Oui" & vbCrLf & "    CLAUSE|/I/INTDP01/INT_DP01" & vbCrLf, Latin1)
        Dim lFen As RaoVB.FenNewRao = Nothing
        Dim lMessages As New List(Of String)
        Dim lGestes As New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub() Cliquer(lFen.btnOngletModification)) _
               .Apres(Function() EnAttente(lFen, "Donation-partage"), Sub() Repondre(lFen, New List(Of String), Keys.D1)) _
               .Apres(Function() Not RaoVB.ModMain.gRedactionEnCours, Sub() RaoVB.ModMain.gActe0Doc.Close())
        Dim lPilote = New Pilote().Quand(Of RaoVB.FenNewRao)(Sub(f)
                                                               lFen = f
                                                               lGestes.Demarrer()
                                                           End Sub)

        Assert.Equal(0, MsgRao(lPilote, lMessages).Lancer("DP|"))

        Assert.Equal({"Désirez-vous enregistrer les modifications" & vbCrLf & "apportées au document ?"}, lMessages)
        Assert.Contains("ADDIN DON01-0-/I/INTDP01/INT_DP01", File.ReadAllText(Path.Combine(mSousDossier, "AC_1234.doc"), Latin1))
        Assert.Equal({"MN=DON01;PN=1;IX=0;RN=1;AU=0"}, File.ReadAllLines(Path.Combine(mSousDossier, "ROA_1234_DtChoix.txt")))
    End Sub

    ''' <summary>
    ''' RAOMICEN : l'acte fermé sans l'enregistrer n'est pas envoyé ; sa copie reste dans
    ''' Sauvegarde et Micen apprend l'abandon par exe\Evt\micenko.txt.
    ''' </summary>
    <Fact>
    Public Sub RaoMicenFermeSansEnregistrerNEnvoieRienEtLeDitAMicen()
        File.Delete(Local & "exe\Evt\micenko.txt")
        Dim lSauvegarde As String = Local & "Sauvegarde\"
        For Each lFichier In Directory.GetFiles(lSauvegarde)
            File.Delete(lFichier)
        Next
        Dim lMessages As New List(Of String)
        Dim lGestes As New Gestes()
        lGestes.Apres(AddressOf RedactionEnAttente, Sub()
                                                        RaoVB.ModMain.gActe0Doc.Content.InsertAfter("PARAGRAPHE ABANDONNE")
                                                        RaoVB.ModMain.gActe0Doc.Close()
                                                    End Sub)
        Dim lPilote = New Pilote().Quand(Of RaoVB.FenNewRao)(Sub(f) lGestes.Demarrer()) _
                                  .Quand(Of RaoVB.MsgRao)(Sub(f)
                                                              lMessages.Add(f.TextMsg)
                                                              Cliquer(f.BtNon)
                                                          End Sub)
        MsgRao(lPilote, lMessages)

        Assert.Equal(0, lPilote.Lancer("RAOMICEN|"))
        ' L'acte du poste, que la prochaine ouverture garde s'il est plus récent, reste sans la modification abandonnée.
        Assert.DoesNotContain("PARAGRAPHE ABANDONNE", File.ReadAllText(Local & "Fichiers\AC_1234.doc", Latin1))
        Assert.Contains("PARAGRAPHE ABANDONNE", File.ReadAllText(Directory.GetFiles(Local & "Sauvegarde\")(0), Latin1))

        Assert.Equal({"Désirez-vous enregistrer les modifications" & vbCrLf & "apportées au document ?",
                      "Attention vous allez quitter l'application sans sauvegarder votre travail." & vbCrLf & "Confirmez-vous cette action ?"}, lMessages)
        Assert.Equal("AC_1234.doc", File.ReadAllText(Local & "exe\Evt\micenko.txt").Trim())
        Assert.Matches("^AC_1234_\d{8}_\d{6}_NotSaved", Path.GetFileName(Assert.Single(Directory.GetFiles(lSauvegarde))))
        Assert.Equal({"VarActe_1234.txt"}, Directory.GetFiles(mSousDossier).Select(Function(f) Path.GetFileName(f)))
    End Sub

    ''' <summary>La boucle de la rédaction tourne : elle suit les demandes de Word.</summary>
    Private Shared Function RedactionEnAttente() As Boolean
        Return RaoVB.ModMain.ActeWatcher.EnableRaisingEvents
    End Function

    Private Shared Function EnAttente(ByVal pFen As RaoVB.FenNewRao, ByVal pQuestion As String) As Boolean
        Return RaoVB.ModNewRao.gNewEnAttenteReponse AndAlso pFen.OngletRaoModif1.Question.Text.Contains(pQuestion)
    End Function

    ''' <summary>Garde la question et ses réponses, puis tape la touche de la réponse dans la liste.</summary>
    Private Shared Sub Repondre(ByVal pFen As RaoVB.FenNewRao, ByVal pQuestions As List(Of String), ByVal pTouche As Keys)
        Dim lListe As ListBox = pFen.OngletRaoModif1.ListRep
        pQuestions.Add(pFen.OngletRaoModif1.Question.Text.Trim() & " | " & String.Join(" / ", lListe.Items.Cast(Of Object)))
        GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lListe, {New KeyEventArgs(pTouche)})
    End Sub

    ''' <summary>Les lignes de l'onglet Rédaction : « question | réponse ».</summary>
    Private Shared Function Reponses(ByVal pControle As Control) As IEnumerable(Of String)
        Return pControle.Controls.Cast(Of Control).SelectMany(Function(c) If(TypeOf c Is RaoVB.LigneRao, {CType(c, RaoVB.LigneRao).Question & " | " & CType(c, RaoVB.LigneRao).Reponse}, Reponses(c)))
    End Function

    ''' <summary>Les clauses du document, dans l'ordre : le nom de chaque champ ADDIN.</summary>
    Private Shared Function Clauses(ByVal pDoc As Microsoft.Office.Interop.Word.Document) As List(Of String)
        Return Text.RegularExpressions.Regex.Matches(pDoc.Content.Text, ChrW(19) & "\s*ADDIN\s+(\S+)").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).ToList()
    End Function

End Class

''' <summary>
''' Les gestes de l'utilisateur dans une fenêtre restée ouverte, l'un après l'autre : chacun attend
''' que sa condition soit vraie (le programme a posé sa question), puis agit.
''' </summary>
Friend Class Gestes

    Private ReadOnly mGestes As New Queue(Of KeyValuePair(Of Func(Of Boolean), Action))
    Private WithEvents mMinuterie As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Function Apres(ByVal pCondition As Func(Of Boolean), ByVal pGeste As Action) As Gestes
        mGestes.Enqueue(New KeyValuePair(Of Func(Of Boolean), Action)(pCondition, pGeste))
        Return Me
    End Function

    Private mLimite As Date

    Public Sub Demarrer()
        mLimite = Date.Now.AddSeconds(30)
        mMinuterie.Start()
    End Sub

    Public ReadOnly Property Restants As Integer
        Get
            Return mGestes.Count
        End Get
    End Property

    Private Sub mMinuterie_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mMinuterie.Tick
        If mGestes.Count = 0 Then
            mMinuterie.Stop()
            Return
        End If
        If Not mGestes.Peek().Key.Invoke() Then
            ' Le programme n'en vient pas là : l'erreur remonte par lui, le test échoue.
            If Date.Now < mLimite Then Return
            mMinuterie.Stop()
            Throw New TimeoutException(mGestes.Count & " geste(s) non atteint(s)")
        End If
        mMinuterie.Stop()
        mGestes.Dequeue().Value.Invoke()
        Demarrer()
    End Sub

End Class
