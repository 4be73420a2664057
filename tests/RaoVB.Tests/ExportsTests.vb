Imports System.Xml.Linq

''' <summary>
''' Les exports et la publication d'un acte : Acte+.xml (PERVAL), le télé@cte, le PDF et le texte,
''' les étiquettes et les factures des reçus de publication, les mentions, le sceau. Chaque test pose
''' son acte, le 1919, dans son propre dossier du serveur (dossier19\Sous9).
''' </summary>
Public Class ExportsTests

    ''' <summary>
    ''' This runs once per test, because xUnit creates a fresh instance for each test method.
    ''' </summary>
    Public Sub New()
        PoserExemple()
    End Sub

    Private Const Fichiers As String = Local & "Fichiers\"
    ''' <summary>
    ''' These paths are computed per instance. dossier19\Sous9 keeps these tests' files apart from
    ''' the example's dossier12\Sous3.
    ''' </summary>
    Private ReadOnly Dossier As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier19")
    Private ReadOnly Sous9 As String = Path.Combine(Dossier, "Sous9")

    ''' <summary>
    ''' Fparam.txt de l'acte 1919 (celui de l'exemple, déplacé), de nature pNature, et ses fichiers sur
    ''' le serveur : les fiches de l'exemple et le document pRtf (aucun : Nothing).
    ''' </summary>
    Private Sub PoserActe(ByVal pNature As String, ByVal pRtf As String)
        ' The example dossier supplies the four fiche files and the act variables that are copied
        ' below.
        Dim lExemple As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier12")
        Dim lParam As String = File.ReadAllText(Path.Combine(Path.GetDirectoryName(Run), "009_RaoVB", "install", "Pelvimex", "Authentic", "Fichiers", "Fparam.txt"), Latin1)
        ' Each Replace acts on the whole text, so every occurrence of dossier12, Sous3 or 1234
        ' changes, not only in paths. The nature changes only where the tag reads exactly
        ' <RefNat>VID</RefNat>; pNature "INS" gives <RefNat>INS</RefNat>.
        File.WriteAllText(Fichiers & "Fparam.txt", lParam.Replace("dossier12", "dossier19").Replace("Sous3", "Sous9").Replace("1234", "1919") _
                          .Replace("<RefNat>VID</RefNat>", "<RefNat>" & pNature & "</RefNat>"), Latin1)
        Directory.CreateDirectory(Sous9)
        ' Overwriting restores the example fiches each time, so text appended by one test
        ' (Clients.txt, Immeubles.txt) does not carry into the next.
        For Each lFiche In {"Clients.txt", "Immeubles.txt", "Contacts.txt", "Dossier.txt"}
            File.Copy(Path.Combine(lExemple, lFiche), Path.Combine(Dossier, lFiche), True)
        Next
        ' The act variables are copied under the 1919 name, read and written in Latin1.
        File.WriteAllText(Path.Combine(Sous9, "VarActe_1919.txt"), File.ReadAllText(Path.Combine(lExemple, "Sous3", "VarActe_1234.txt"), Latin1), Latin1)
        ' Every AC_1919* file is removed on the server and locally, so the xml, pdf, txt, mentions
        ' or doc left by an earlier test cannot satisfy an assertion.
        For Each lFichier In Directory.GetFiles(Sous9, "AC_1919*").Concat(Directory.GetFiles(Fichiers, "AC_1919*"))
            File.Delete(lFichier)
        Next
        ' Nothing leaves no act document at all, which is the case
        ' SansActeSurLeServeurLExportLeDitEtRendUn relies on.
        If pRtf IsNot Nothing Then File.WriteAllText(Path.Combine(Sous9, "AC_1919.doc"), pRtf, Latin1)
        ' Chaque lancement de RaoVB part sans mention : celles d'un test précédent ne restent pas.
        RaoVB.ModXml.gTabPVI = New String() {}
        ' New String(0) {} has one element (upper bound 0), while gTabPVI above is set to an empty
        ' array.
        RaoVB.ModXml.gTabTFCTC = New String(0) {}
        RaoVB.ModXml.gTabTCTNRC = New String(0) {}
    End Sub

    ''' <summary>Un document RTF : ses paragraphes l'un après l'autre.</summary>
    Private Shared Function Rtf(ByVal ParamArray pParagraphes As String()) As String
        ' The header sets code page 1252 and one font, f0, in Times New Roman. It sets margins of
        ' 1400 twips and 12-point text (fs24 counts half-points). The paragraphs follow, then the
        ' closing brace.
        Return "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\froman Times New Roman;}}\margl1400\margr1400\margt1400\margb1400\f0\fs24" & vbCrLf &
               String.Concat(pParagraphes) & "}"
    End Function

    ''' <summary>Un paragraphe sans clause.</summary>
    Private Shared Function Par(ByVal pTexte As String) As String
        ' \pard resets paragraph formatting, \qj justifies the text, and \par ends the paragraph.
        Return "\pard\qj " & pTexte & "\par" & vbCrLf
    End Function

    ''' <summary>
    ''' Une clause de la rédaction : son champ ADDIN (MENU-occurrence-..., l'occurrence de son index : le
    ''' vendeur, l'immeuble...), son repère masqué {DOSSIER:NOM}, son texte.
    ''' </summary>
    Private Shared Function Clause(ByVal pOccurrence As Integer, ByVal pDossier As String, ByVal pNom As String, ByVal pTexte As String) As String
        ' For example, Clause(1, "VID", "PLUSVALUE", "X") gives an empty-result field with
        ' instruction ADDIN MENU-1-\S\VID\PLUSVALUE \* MERGEFORMAT (each doubled backslash is one
        ' escaped backslash in RTF). Then comes hidden text (\v) {VID:PLUSVALUE}, with escaped
        ' braces, then X.
        Return "\pard\qj {\field{\*\fldinst ADDIN MENU-" & pOccurrence & "-\\S\\" & pDossier & "\\" & pNom & " \\* MERGEFORMAT}{\fldrslt }}{\v \{" & pDossier & ":" & pNom & "\}}" &
               pTexte & "\par" & vbCrLf
    End Function

    ''' <summary>La vente de l'exemple telle que la rédaction l'écrit ; pSecondVendeur : les clauses d'un second vendeur.</summary>
    Private Shared Function ActeVente(Optional ByVal pSecondVendeur As String = "") As String
        ' pSecondVendeur goes right after PLUSVALUE and before FINPN, so a second vendor's clauses
        ' stay inside the part the tests treat as normalized. An empty string adds nothing.
        Return Rtf(Par("{\b VENTE}"),
                   Clause(1, "VID", "VEND_CELIB", "Monsieur Jean DUPONT, celibataire, vendeur."),
                   Clause(1, "VID", "ACQ_COUPLE", "Monsieur Paul MARTIN et Madame Marie MARTIN, acquereurs."),
                   Clause(1, "VID", "DESIG_MAISON", "Une maison d'habitation a Lyon, 8 rue des Lilas."),
                   Clause(1, "VID", "PRIX_PRET", "Prix : 250 000,00 EUR paye au moyen d'un pret."),
                   Clause(1, "VID", "PLUSVALUE", "Exoneration de plus-value : residence principale du vendeur."),
                   pSecondVendeur,
                   Clause(1, "VID", "FINPN", "FIN DE LA PARTIE NORMALISEE"),
                   Clause(1, "VID", "CERTIFICAT", "Le notaire certifie l'identite des parties."),
                   Clause(1, "VID", "CLOTURE", "Dont acte sur deux pages."))
    End Function

    ''' <summary>Ce que le serveur a reçu dans le sous-dossier de l'acte.</summary>
    Private Function Recu(ByVal pNom As String) As String
        ' This reads a file from the act's subfolder on the server, in Latin1.
        Return File.ReadAllText(Path.Combine(Sous9, pNom), Latin1)
    End Function

    <Fact>
    Public Sub ActePervalXmlEcritLesValeursDeLActe()
        ' Les valeurs de l'exemple : un vendeur, un couple d'acquéreurs, un immeuble de deux parcelles.
        PoserActe("VID", Nothing)
        ' The old export is deleted, so the assertions read a freshly written Acte+.xml.
        File.Delete(Fichiers & "Acte+.xml")
        ' Le vendeur est né à Villeurbanne ; un second bien, un garage sans nature, n'entre pas dans l'export.
        File.AppendAllText(Path.Combine(Dossier, "Clients.txt"), "<1H_9.1>Villeurbanne</1H_9.1>" & vbCrLf, Latin1)
        File.AppendAllText(Path.Combine(Dossier, "Immeubles.txt"), "<1B_2.2>Garage</1B_2.2>" & vbCrLf & "<1B_39.2>0</1B_39.2>" & vbCrLf, Latin1)
        File.WriteAllText(Path.Combine(Sous9, "VarActe_1919.txt"), File.ReadAllText(Path.Combine(Sous9, "VarActe_1919.txt"), Latin1).Replace("<V_21.1>1</V_21.1>", "<V_21.1>2</V_21.1>"), Latin1)

        Assert.Equal(0, New Pilote().Lancer("ACTEPERVALXML"))

        ' The export is deserialized with RaoVB's own acte type, so values are checked by field
        ' rather than by text search.
        Dim lActe = DirectCast(New Xml.Serialization.XmlSerializer(GetType(RaoVB.acte)).Deserialize(New StringReader(File.ReadAllText(Fichiers & "Acte+.xml", Latin1))), RaoVB.acte)
        Assert.Equal("Maître Claire NOTAIRE", lActe.notaires(0).notaire(0).raisonsociale)
        ' The couple of purchasers must come out as one party, so exactly two qualities are
        ' expected, in order.
        Assert.Equal({"vendeur", "acquéreur"}, lActe.partie.Select(Function(p) p.qualite.ToString()))
        Assert.Contains("DUPONT", File.ReadAllText(Fichiers & "Acte+.xml", Latin1))
        Assert.Contains("MARTIN", File.ReadAllText(Fichiers & "Acte+.xml", Latin1))
        ' The birthplace comes from the 1H_9.1 line appended to Clients.txt. It is found on the
        ' first party's first clefapp item, as a clientppType.
        Assert.Equal("Villeurbanne", DirectCast(lActe.partie(0).clefapp(0).Items(0), RaoVB.clientppType).etatcivil.communenaissance)
        Assert.Equal("Les Lilas", Assert.Single(lActe.immeuble).nom)
        ' Expected are the single immeuble's first volume and each parcel's section and number,
        ' joined by a space.
        Assert.Equal({"AB 123", "AB 124"}, lActe.immeuble(0).volume(0).cadastre.Select(Function(c) c.section & " " & c.numero))
    End Sub

    <Fact>
    Public Sub EnvoiTeleRangeLesClausesDeLaVenteDansLeursSections()
        PoserActe("VID", ActeVente())

        Assert.Equal(0, New Pilote().Lancer("ENVOITELE|1919|PERVAL"))

        Dim lXml = XDocument.Parse(Recu("AC_1919.xml"))
        ' lSection joins the text of every element with that name anywhere in the document. A
        ' clause therefore only has to land in one such element.
        Dim lSection = Function(pNom As String) String.Concat(lXml.Descendants(pNom).Select(Function(e) e.Value))
        Assert.Contains("VENTE", lSection("date-redacteur"))
        Assert.Contains("Jean DUPONT", lSection("etat-civil-parties"))
        Assert.Contains("Marie MARTIN", lSection("etat-civil-parties"))
        Assert.Contains("rue des Lilas", lSection("designation-immeuble"))
        Assert.Contains("250 000,00 EUR", lSection("prix-modalites-paiement"))
        Assert.Contains("identite des parties", lSection("certificat-identite-parties"))
        ' The closing clause is expected under par1.
        Assert.Contains("Dont acte", lSection("par1"))
        ' La clause d'exonération est la mention du premier vendeur.
        Assert.Equal("<PVI.1>Exoneration de plus-value : residence principale du vendeur.</PVI.1>", Recu("AC_1919_Mentions.txt").Trim())
    End Sub

    <Fact>
    Public Sub EnvoiTeleDonneSaMentionAChaqueVendeur()
        ' The second vendor's PLUSVALUE clause uses occurrence 2. In the mentions file this gives
        ' a PVI.2 line after PVI.1, so the tag number follows the clause occurrence.
        PoserActe("VID", ActeVente(Clause(2, "VID", "PLUSVALUE", "Exoneration de plus-value : premiere cession du second vendeur.")))

        Assert.Equal(0, New Pilote().Lancer("ENVOITELE|1919|PERVAL"))

        Assert.Equal({"<PVI.1>Exoneration de plus-value : residence principale du vendeur.</PVI.1>",
                      "<PVI.2>Exoneration de plus-value : premiere cession du second vendeur.</PVI.2>"},
                     Recu("AC_1919_Mentions.txt").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub EnvoiTeleSansPervalDitLesSectionsManquantes()
        PoserActe("VID", ActeVente())
        Dim lMessages As New List(Of String)

        ' Without PERVAL, the verb reports every section it could not find in one message, one per
        ' line. It still writes AC_1919.xml and returns 0.
        Assert.Equal(0, MsgRao(New Pilote(), lMessages).Lancer("ENVOITELE|1919"))

        Assert.Equal({"""Qualification juridique"" non trouvée.", """Effet relatif"" non trouvée.", """Charges et conditions"" non trouvée.",
                      """Propriété entrée en jouissance"" non trouvée.", """Projet de liquidation des droits"" non trouvée.", """Mention de clôture"" non trouvée."},
                     Assert.Single(lMessages).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
        Assert.True(File.Exists(Path.Combine(Sous9, "AC_1919.xml")))
    End Sub

    <Fact>
    Public Sub EnvoiTeleDUneInscriptionSuitSesRubriques()
        ' Each "n|HEADING" pair becomes one section entry. For example, "4|CREANCIER" gives
        ' <ClauseSection NumSectionTeleActe="4">CREANCIER</ClauseSection>. The file is written in
        ' Latin1 into the program zone.
        File.WriteAllText(Path.Combine(Serveur, "fichiers", "ZONE_PROGRAMME", "Paradi", "ParaIns2008.xml"),
            "<ClausesPartie>" & String.Concat({"1|OBJET DE L'INSCRIPTION", "3|TITRE DU CREANCIER", "4|CREANCIER", "5|PROPRIETAIRE GREVE", "6|IMMEUBLE GREVE",
                                              "8|CREANCE GARANTIE", "10|CERTIFICATION"}.Select(Function(s) "<ClauseSection NumSectionTeleActe=""" & s.Split("|"c)(0) & """>" & s.Split("|"c)(1) & "</ClauseSection>")) &
            "</ClausesPartie>", Latin1)
        ' This act uses plain paragraphs, each heading followed by its text. With the INS nature
        ' and that section file, the export is expected to follow the headings.
        PoserActe("INS", Rtf(Par("OBJET DE L'INSCRIPTION"), Par("Privilege de preteur de deniers."), Par("CREANCIER"), Par("Credit Lyonnais, a Lyon."),
                             Par("PROPRIETAIRE GREVE"), Par("Monsieur Paul MARTIN."), Par("IMMEUBLE GREVE"), Par("Une maison a Lyon, 8 rue des Lilas."),
                             Par("CREANCE GARANTIE"), Par("200 000,00 EUR."), Par("CERTIFICATION"), Par("Le notaire certifie l'identite des parties.")))

        Assert.Equal(0, New Pilote().Lancer("ENVOITELE|1919"))

        Dim lXml = XDocument.Parse(Recu("AC_1919.xml"))
        Dim lSection = Function(pNom As String) String.Concat(lXml.Descendants(pNom).Select(Function(e) e.Value))
        Assert.Equal("texte-inscription", lXml.Root.Name.LocalName)
        Assert.Contains("Credit Lyonnais", lSection("creancier"))
        Assert.Contains("Paul MARTIN", lSection("proprietaire-greve"))
        Assert.Contains("200 000,00 EUR", lSection("creance-garantie"))
        ' The creditor's text must start at its own heading and not leak into the preceding
        ' section.
        Assert.DoesNotContain("Credit Lyonnais", lSection("objet-inscription"))
    End Sub

    <Fact>
    Public Sub EnvoiTelePdfEcritLeTexteDeLActe()
        PoserActe("VID", ActeVente())

        Assert.Equal(0, New Pilote().Lancer("ENVOITELEPDF"))

        Dim lPdf As String = Recu("AC_1919.pdf")
        Assert.StartsWith("%PDF", lPdf)
        Assert.Contains("Monsieur Jean DUPONT, celibataire, vendeur.", lPdf)
        Assert.Contains("Dont acte sur deux pages.", lPdf)
        ' La table xref et le trailer comptent tous les objets, polices comprises, plus l'objet 0.
        Dim lTaille As String = CStr(Text.RegularExpressions.Regex.Matches(lPdf, "\d+ 0 obj").Count + 1)
        Assert.Contains("xref" & vbLf & "0 " & lTaille & vbLf, lPdf)
        Assert.Contains("/Size " & lTaille & vbLf, lPdf)
    End Sub

    <Fact>
    Public Sub ExportActeTxtEcritLeTexteEtRendZero()
        PoserActe("VID", ActeVente())

        Assert.Equal(0, New Pilote().Lancer("EXPORTACTETXT"))

        ' Splitting on CRLF with None keeps empty lines, so Take(2) checks the first two lines
        ' exactly: the title, then the first clause's text.
        Dim lLignes = Recu("AC_1919.txt").Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal({"VENTE", "Monsieur Jean DUPONT, celibataire, vendeur."}, lLignes.Take(2))
        ' No field marker such as "<$" and no hidden {VID:...} text may reach the text export.
        Assert.DoesNotContain(lLignes, Function(l) l.Contains("<$") OrElse l.Contains("VID:"))
    End Sub

    <Fact>
    Public Sub SansActeSurLeServeurLExportLeDitEtRendUn()
        PoserActe("VID", Nothing)
        Dim lMessages As New List(Of String)

        ' A missing act makes the verb return 1 with a single message, unlike the other failures
        ' here, which return 0.
        Assert.Equal(1, MsgRao(New Pilote(), lMessages).Lancer("EXPORTACTETXT"))

        Assert.Equal({"L'acte est introuvable sur le serveur."}, lMessages)
    End Sub

    ' ---- Les reçus de publication (télé@ctes 2009) : étiquettes et factures ----

    Private Const Aspiration As String = Local & "aspiration\"

    ''' <summary>L'objet tel que le sérialiseur de RaoVB l'écrit, comme élément d'un flux.</summary>
    Private Shared Function Element(ByVal pObjet As Object) As Xml.XmlElement
        ' The object is serialized to text, then reloaded as an XmlDocument. Its root element can
        ' then sit in flux2009.Any beside other elements.
        Dim lTexte As New StringWriter
        Dim lSerialiseur As New Xml.Serialization.XmlSerializer(pObjet.GetType())
        lSerialiseur.Serialize(lTexte, pObjet)
        Dim lDoc As New Xml.XmlDocument
        lDoc.LoadXml(lTexte.ToString())
        Return lDoc.DocumentElement
    End Function

    ''' <summary>La mention de publication d'un dépôt de numéro pSequence.</summary>
    Private Shared Function Mention(ByVal pSequence As String) As RaoVB.Mention_Publication_2009Type
        ' The reference fields combine as "2024 D " plus pSequence, which is what the label tests
        ' look for. Duties of 125 plus 15 in salaries give the liquidation total of 140.
        Return New RaoVB.Mention_Publication_2009Type With {
            .conservateur = New RaoVB.Conservateur_2009Type With {.libconservateur = "Le comptable", .prenomconservateur = "Anne", .nomconservateur = "DURAND"},
            .publication = New RaoVB.Publication_2009Type With {
                .datedepot = New RaoVB.Date_Depot_2009Type With {.libdatedepot = "Déposé le", .datedudepot = New Date(2024, 3, 5)},
                .lieudepot = New RaoVB.Lieu_Depot_2009Type With {.liblieudepot = "SPF", .nomconservation = "LYON 1"},
                .referencedepot = New RaoVB.Reference_Depot_2009Type With {.annee = "2024", .code = RaoVB.Reference_Depot_2009TypeCode.D, .sequence = pSequence},
                .droits = New RaoVB.Droits_2009Type With {.montanttotaldroits = 125D, .montantsalaires = 15D, .montanttotalliquidation = 140D, .montantdurecu = "140,00"}}}
    End Function

    ''' <summary>Un reçu : le flux de la vente du dossier 2024-0042, qui porte pPremier (une mention, une facture).</summary>
    Private Shared Function Recepisse(ByVal pPremier As Object) As String
        ' Any holds the given mention or invoice, followed by an empty Acte-vente element.
        Dim lFlux As New RaoVB.flux2009 With {
            .label = New RaoVB.Label_2009Type With {.referenceexternedossier = "2024-0042-A", .intituledossier = "Vente DUPONT / MARTIN"},
            .Any = {Element(pPremier), New Xml.XmlDocument().CreateElement("Acte-vente")}}
        Dim lTexte As New StringWriter
        Dim lSerialiseur As New Xml.Serialization.XmlSerializer(GetType(RaoVB.flux2009))
        lSerialiseur.Serialize(lTexte, lFlux)
        Return lTexte.ToString()
    End Function

    ''' <summary>F_envoi.xml, l'envoi dont le portail a gardé les reçus pRecus (chemins sur le serveur).</summary>
    Private Shared Sub PoserEnvoi(ByVal ParamArray pRecus As String())
        ' Each reçu path gets one F_etiquette, and all of them share the same signing date,
        ' dossier number and label.
        Dim lEnvoi As New RaoVB.F_teleenvoi With {.F_etiquette = pRecus.Select(Function(r) New RaoVB.F_etiquette With {
            .f_etiquette_si = r, .f_etiquette_datesigne = "05/03/2024", .f_etiquette_numdos = "2024-0042", .f_etiquette_libdos = "Vente DUPONT / MARTIN"}).ToArray()}
        ' False overwrites any earlier F_envoi.xml. The file is written in Latin1.
        Using lFichier As New StreamWriter(Fichiers & "F_envoi.xml", False, Latin1)
            Dim lSerialiseur As New Xml.Serialization.XmlSerializer(GetType(RaoVB.F_teleenvoi))
            lSerialiseur.Serialize(lFichier, lEnvoi)
        End Using
    End Sub

    ''' <summary>Le dossier des reçus de l'installation (./start le pose) vidé, puis un dossier 2024.</summary>
    Private Shared Sub ViderAspiration()
        ' Only subfolders are deleted; files at the root of the reçus folder stay.
        For Each lDossier In Directory.GetDirectories(Aspiration)
            Directory.Delete(lDossier, True)
        Next
        Directory.CreateDirectory(Aspiration & "2024")
    End Sub

    <Fact>
    Public Sub GenEtiqFaitUneEtiquetteParRecuEtLesMarque()
        ViderAspiration()
        File.WriteAllText(Aspiration & "2024\recu1.xml", Recepisse(Mention("1001")), Text.Encoding.UTF8)
        File.WriteAllText(Aspiration & "2024\recu2.xml", Recepisse(Mention("1002")), Text.Encoding.UTF8)

        Assert.Equal(0, New Pilote().Lancer("GENETIQ"))

        Dim lEtiquettes As String = RaoVB.ModMain.gMonDoc.Content.Text
        Assert.Contains("Références dépôt : 2024 D 1001", lEtiquettes)
        Assert.Contains("Références dépôt : 2024 D 1002", lEtiquettes)
        Assert.Contains("Dossier 2024-0042 Vente DUPONT / MARTIN", lEtiquettes)
        Assert.Contains("Au SPF de  : LYON 1", lEtiquettes)
        Assert.DoesNotContain("[ETIQUETTE]", File.ReadAllText(Fichiers & "Etiquette.rtf", Latin1))
        ' After GENETIQ, each reçu carries the _etiq suffix, and no unmarked file is left in the
        ' 2024 folder.
        Assert.Equal({"recu1.xml_etiq", "recu2.xml_etiq"}, Directory.GetFiles(Aspiration & "2024").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub GenEtiqSansRecuNeFaitAucuneEtiquette()
        ViderAspiration()
        ' A reçu already marked _etiq is skipped. No label is produced, yet the [ETIQUETTE]
        ' placeholder is still gone from Etiquette.rtf.
        File.WriteAllText(Aspiration & "2024\recu1.xml_etiq", Recepisse(Mention("1001")), Text.Encoding.UTF8)

        Assert.Equal(0, New Pilote().Lancer("GENETIQ"))

        Assert.DoesNotContain("Références", RaoVB.ModMain.gMonDoc.Content.Text)
        Assert.DoesNotContain("[ETIQUETTE]", File.ReadAllText(Fichiers & "Etiquette.rtf", Latin1))
    End Sub

    <Fact>
    Public Sub EditEtiqFaitLEtiquetteDuRecuDonne()
        Directory.CreateDirectory(Path.Combine(Serveur, "fichiers", "INIT", "Recus"))
        File.WriteAllText(Path.Combine(Serveur, "fichiers", "INIT", "Recus", "recu3.xml"), Recepisse(Mention("3003")), Text.Encoding.UTF8)

        ' Counting the verb as field 0, field 4 is the model, field 5 the reçu path under the
        ' server's INIT zone, and fields 6 to 8 the signing date, dossier number and label.
        Assert.Equal(0, New Pilote().Lancer("EDITETIQ||||Model\Etiquette.rtf|\Recus\recu3.xml|05/03/2024|2024-0042|Vente DUPONT / MARTIN"))

        Dim lEtiquette As String = RaoVB.ModMain.gMonDoc.Content.Text
        Assert.Contains("En date du 05/03/2024", lEtiquette)
        Assert.Contains("Références dépôt : 2024 D 3003", lEtiquette)
        Assert.Contains("Le comptable : Anne DURAND", lEtiquette)
    End Sub

    <Fact>
    Public Sub GetEtiqEcritLEtiquetteDuPremierRecuEnTexte()
        File.WriteAllText(Fichiers & "recu4.xml", Recepisse(Mention("4004")), Text.Encoding.UTF8)
        ' Only recu4.xml exists locally. recu5.xml is listed second, and GETETIQ must use the
        ' first entry.
        PoserEnvoi("\Recus\recu4.xml", "\Recus\recu5.xml")
        File.Delete(Fichiers & "etiq.txt")

        Assert.Equal(0, New Pilote().Lancer("GETETIQ"))

        Dim lLignes = File.ReadAllLines(Fichiers & "etiq.txt", Text.Encoding.UTF8)
        Assert.Equal("Dossier 2024-0042 Vente DUPONT / MARTIN", lLignes(0))
        Assert.Equal("En date du 05/03/2024 Références dépôt : 2024 D 4004", lLignes(1))
        ' The deposit date is expected without leading zeros.
        Assert.Equal("Déposé le : 5/3/2024", lLignes(2))
        ' With a single label, no line of asterisks is expected.
        Assert.DoesNotContain("*****", lLignes)
    End Sub

    <Fact>
    Public Sub EditFactFaitLaFeuilleDesFactures()
        ' The test expects the reçu path given in F_envoi.xml to resolve to this Envoi folder of
        ' dossier19 on the server.
        Dim lEnvoi As String = Path.Combine(Serveur, "fichiers", "DOSSIER_ENVOI", "container1", "dossier19", "Envoi")
        Directory.CreateDirectory(lEnvoi)
        File.WriteAllText(Path.Combine(lEnvoi, "facture1.xml"), Recepisse(New RaoVB.Facture_Dematerialisee_2009Type), Text.Encoding.UTF8)
        PoserEnvoi("\Pelvimex\Dossiers\container1\dossier19\Envoi\facture1.xml")

        Assert.Equal(0, New Pilote().Lancer("EDITFACT"))

        Dim lFeuille As String = RaoVB.ModMain.gMonDoc.Content.Text
        Assert.Contains("Dossier 2024-0042 Vente DUPONT / MARTIN", lFeuille)
        Assert.Contains("En date du 05/03/2024", lFeuille)
    End Sub

    <Fact>
    Public Sub EditFacturesOuvreChaqueFactureEtLesImprime()
        Dim lEnvoi As String = Path.Combine(Serveur, "fichiers", "DOSSIER_ENVOI", "container1", "dossier19", "Envoi")
        Directory.CreateDirectory(lEnvoi)
        File.WriteAllText(Path.Combine(lEnvoi, "facture1.xml"), Recepisse(New RaoVB.Facture_Dematerialisee_2009Type), Text.Encoding.UTF8)
        File.WriteAllText(Path.Combine(lEnvoi, "facture2.xml"), Recepisse(New RaoVB.Facture_Dematerialisee_2009Type), Text.Encoding.UTF8)
        PoserEnvoi("\Pelvimex\Dossiers\container1\dossier19\Envoi\facture1.xml", "\Pelvimex\Dossiers\container1\dossier19\Envoi\facture2.xml")
        ' The printer folder is removed first, so only PDFs from this run are counted.
        Dim lImprimante As String = Path.Combine(Run, "imprimante")
        If Directory.Exists(lImprimante) Then Directory.Delete(lImprimante, True)
        Dim lMessages As New List(Of String)

        Assert.Equal(0, MsgRao(New Pilote(), lMessages).Lancer("EDITFACTURES"))

        Assert.Equal({"Désirez-vous imprimer les factures ?"}, lMessages)
        ' Each invoice gives one PDF named after it with the suffix .1.pdf, and the verb asks one
        ' confirmation question first.
        Assert.Equal({"facture1.1.pdf", "facture2.1.pdf"}, Directory.GetFiles(lImprimante).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    ' ---- Les mentions et le sceau ----

    <Fact>
    Public Sub EditMentionEcritLaMentionChoisiePourLeVendeur()
        PoserActe("VID", ActeVente())
        Dim lListes As New List(Of String)

        ' The callback plays the user in the mention dialog. It records both lists, picks the
        ' vendor at index 1 (index 0 is the "all vendors" entry), selects the exemption clause in
        ' the displayed act, copies it and confirms.
        Dim lPilote = New Pilote().Quand(Of RaoVB.ModMentionDial)(
            Sub(f)
                lListes.AddRange(f.CbVendeur.Items.Cast(Of String)().Concat(f.CbImm.Items.Cast(Of String)()))
                f.CbVendeur.SelectedIndex = 1
                Dim lTexte As String = "Exoneration de plus-value : residence principale du vendeur."
                ' The clause is located in RtbDoc's text, and the selection spans exactly its
                ' length.
                f.RtbDoc.Select(f.RtbDoc.Text.IndexOf(lTexte), lTexte.Length)
                Cliquer(f.BtCopier)
                Cliquer(f.BtOk)
            End Sub)

        Assert.Equal(0, lPilote.Lancer("EDITMENTION"))

        Assert.Equal({"Tous les vendeurs", "DUPONT Jean", "Tous les immeubles", "Une maison d'habitation à Lyon (69003), 8 rue des Lilas"}, lListes)
        Assert.Equal("<PVI.1>Exoneration de plus-value : residence principale du vendeur.</PVI.1>", Recu("AC_1919_Mentions.txt").Trim())
    End Sub

    <Fact>
    Public Sub EditMentionAnnuleeNEcritRienEtRendUn()
        PoserActe("VID", ActeVente())

        ' Cancel makes the verb return 1 and write no mentions file.
        Assert.Equal(1, New Pilote().Quand(Of RaoVB.ModMentionDial)(Sub(f) Cliquer(f.BtAnnuler)).Lancer("EDITMENTION"))

        Assert.False(File.Exists(Path.Combine(Sous9, "AC_1919_Mentions.txt")))
    End Sub

    ''' <summary>Une image PNG d'un point.</summary>
    Private Shared ReadOnly Sceau As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==")

    <Fact>
    Public Sub IntegreSceauMetLImageAuBoutDuDocument()
        File.WriteAllBytes(Fichiers & "sceau.png", Sceau)
        File.WriteAllText(Fichiers & "Copie.doc", Rtf(Par("Copie authentique.")), Latin1)

        ' INTEGRESCEAU takes the image path, then the document path, both local and absolute. The
        ' document is changed in place.
        Assert.Equal(0, New Pilote().Lancer("INTEGRESCEAU|" & Fichiers & "sceau.png|" & Fichiers & "Copie.doc"))

        ' [\s\S]* also crosses line breaks, so the picture (\pngblip) may appear anywhere after
        ' the text.
        Assert.Matches("Copie authentique\.[\s\S]*\\pngblip", File.ReadAllText(Fichiers & "Copie.doc", Latin1))
    End Sub

    <Fact>
    Public Sub IntegreSceauV2RenvoieLActeScelleAuServeur()
        PoserActe("VID", ActeVente())
        File.WriteAllBytes(Fichiers & "sceau.png", Sceau)

        ' The V2 verb gets only the image. It works on the act AC_1919.doc that Fparam.txt points
        ' to and sends it back to the server.
        Assert.Equal(0, New Pilote().Lancer("INTEGRESCEAUV2|" & Fichiers & "sceau.png"))

        Assert.Matches("Dont acte sur deux pages\.[\s\S]*\\pngblip", Recu("AC_1919.doc"))
    End Sub

End Class
