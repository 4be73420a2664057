Imports System.Reflection

''' <summary>
''' Les produits de l'acte (SPROD, TPROD) : chaque ligne de AVSP.txt construite dans Word depuis son
''' modèle et les valeurs de l'acte, montrée dans la fenêtre des produits puis renvoyée au serveur ; et
''' le formulaire d'un type d'acte et de client (EDIFORM), rempli et imprimé.
''' </summary>
Public Class ProduitsTests
    Implements IDisposable

    ''' <summary>
    ''' RTF prefix shared by every document the tests write; it leaves the outer group open, so each
    ''' body passed after it must end with "}" (usually "\par}") for Word to read a complete
    ''' document.
    ''' </summary>
    Private Const Entete As String = "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\froman Times New Roman;}}\f0\fs24 "
    ''' <summary>
    ''' Server subfolder of the act: AVSP.txt and the SP_n control files are written here, and the
    ''' SP_n.doc/.pdf products are read back from here by SurLeServeur.
    ''' </summary>
    Private ReadOnly mSous3 As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier12", "Sous3")
    ''' <summary>
    ''' Folder where Modele puts the templates named in the third field of an AVSP line, such as
    ''' Attest.doc.
    ''' </summary>
    Private ReadOnly mModeles As String = Path.Combine(Serveur, "fichiers", "_1_modele", "Model", "SModel")
    ''' <summary>
    ''' Printed output lands in this folder; the constructor deletes it, so each test's
    ''' Directory.GetFiles(mImprimante) sees only its own prints.
    ''' </summary>
    Private ReadOnly mImprimante As String = Path.Combine(Run, "imprimante")

    Public Sub New()
        PoserExemple()
        ' RaoVB copies through cmd.exe, found in the run folder where ./start runs it.
        Directory.SetCurrentDirectory(Run)
        ' Fparam.txt is copied with overwrite set to True because every test's constructor copies
        ' it again into the same local folder.
        Directory.CreateDirectory(Local & "exe\Evt")
        File.Copy(Path.Combine(Run, "..", "009_RaoVB", "install", "Pelvimex", "Authentic", "Fichiers", "Fparam.txt"), Local & "Fichiers\Fparam.txt", True)
        Directory.CreateDirectory(mSous3)
        Directory.CreateDirectory(mModeles)
        ' Leftover SP_* files from an earlier test, on the server and in the local Fichiers
        ' folder, are removed so that an assertion on SP_1.doc can only pass on a product built by
        ' the current run.
        For Each lFichier In Directory.GetFiles(mSous3, "SP_*").Concat(Directory.GetFiles(Local & "Fichiers", "SP_*"))
            File.Delete(lFichier)
        Next
        ' The act itself: templates holding [ACTE] are expected to carry "ACTE DE VENTE" into the
        ' product, and the missing-template test still finds this text in SP_1.doc.
        File.WriteAllText(Path.Combine(mSous3, "AC_1234.doc"), Entete & "ACTE DE VENTE\par}", Latin1)
        If Directory.Exists(mImprimante) Then Directory.Delete(mImprimante, True)
        ' Chaque lancement est un RaoVB neuf : sa fenêtre des produits, aucun produit lu, ni PDF ni Word caché.
        NouvelleFenetre()
        ' Shared fields of RaoVB modules keep their values from one test to the next in the same
        ' process, so the ones the product code reads are reset here to match a new RaoVB start.
        RaoVB.ModMain.gWordEvt = 0
        ' Every non-public shared String() field of ModSProd is set to Nothing and every field
        ' whose name starts with gGenerePdf to False; a new field of another type would not be
        ' reset by this loop.
        For Each lChamp In GetType(RaoVB.ModSProd).GetFields(BindingFlags.NonPublic Or BindingFlags.Static)
            If lChamp.FieldType Is GetType(String()) Then lChamp.SetValue(Nothing, Nothing)
            If lChamp.Name.StartsWith("gGenerePdf") Then lChamp.SetValue(Nothing, False)
        Next
    End Sub

    ''' <summary>La fenêtre des produits que RaoVB laisse en finissant (son processus s'arrêterait) est fermée.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Replacing the window, rather than only disposing it, leaves gwNewRao pointing at a live
        ' FenNewRao for the next test.
        NouvelleFenetre()
    End Sub

    ''' <summary>
    ''' The dispose and the construction both run inside SurLeFilUI, so the old window is gone
    ''' before gwNewRao points to the new one.
    ''' </summary>
    Private Shared Sub NouvelleFenetre()
        SurLeFilUI(Sub()
                       RaoVB.ModMain.gwNewRao.Dispose()
                       RaoVB.ModMain.gwNewRao = New RaoVB.FenNewRao
                   End Sub)
    End Sub

    ''' <summary>
    ''' Lines are joined with CRLF and followed by one more CRLF: Avsp("a", "b") writes "a\r\nb\r\n"
    ''' in Latin1.
    ''' </summary>
    Private Sub Avsp(ByVal ParamArray pLignes() As String)
        File.WriteAllText(Path.Combine(mSous3, "AVSP.txt"), String.Join(vbCrLf, pLignes) & vbCrLf, Latin1)
    End Sub

    Private Sub Modele(ByVal pNom As String, ByVal pTexte As String)
        File.WriteAllText(Path.Combine(mModeles, pNom), Entete & pTexte, Latin1)
    End Sub

    ''' <summary>
    ''' File.ReadAllText throws when the product was never written, which fails the test at that
    ''' point instead of at a later Contains.
    ''' </summary>
    Private Function SurLeServeur(ByVal pNom As String) As String
        Return File.ReadAllText(Path.Combine(mSous3, pNom), Latin1)
    End Function

    ''' <summary>
    ''' Quand la fenêtre des produits montre les pNombre produits construits, le premier en surbrillance, pAction y joue
    ''' l'utilisateur (ou dans Word).
    ''' </summary>
    Private Shared Function QuandProduitsPrets(ByVal pPilote As Pilote, ByVal pNombre As Integer, ByVal pAction As Action(Of RaoVB.OngletProd)) As Pilote
        ' Products are built after the window is shown, so a 200 ms WinForms timer polls until all
        ' four conditions hold. For example, with pNombre = 2, gNbDoc = 2 and one product still in
        ' Generation, the tick returns and retries.
        Return pPilote.Quand(Of RaoVB.FenNewRao)(
            Sub(f)
                Dim lMinuterie As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler lMinuterie.Tick, Sub()
                                                Dim lProduits = f.OngletProd1.laraoprod.ListeProduits.Cast(Of RaoVB.LigneProduit)().ToList()
                                                If RaoVB.ModSProd.gNbDoc < pNombre OrElse lProduits.Count < pNombre OrElse lProduits.Any(Function(p) p.Generation) OrElse
                                                   f.OngletProd1.laraoprod.ProduitSelection Is Nothing Then Return
                                                ' The timer is stopped and disposed before pAction,
                                                ' so the action runs once even when it opens dialogs
                                                ' that keep pumping messages and would otherwise let
                                                ' further ticks fire.
                                                lMinuterie.Stop()
                                                lMinuterie.Dispose()
                                                pAction(f.OngletProd1)
                                            End Sub
                lMinuterie.Start()
            End Sub)
    End Function

    ''' <summary>Tout cocher, fermer, et répondre oui à l'enregistrement.</summary>
    Private Shared Sub ToutFermer(ByVal pOnglet As RaoVB.OngletProd)
        ' Everything is checked before Fermer, so every product is part of what the save covers.
        pOnglet.cbToutSelectionner.Checked = True
        Cliquer(pOnglet.btnFermer)
    End Sub

    <Fact>
    Public Sub SProdConstruitChaqueProduitAvecLesValeursDeLActeLImprimeEtLEnvoieAuServeur()
        ' Two R|CREE products built from two templates; the Lancer result asserted below matches
        ' the product count in each test of this class (2 here, 1 for single-product runs).
        Avsp("<SP_1>R|CREE|Attest.doc||Attestation|</SP_1>", "<SP_2>R|CREE|Lettre.doc||Lettre|</SP_2>")
        ' [:1H_4] and [:V_1] are act variables and [ACTE] is the act text; the assertions expect
        ' DUPONT, 250 000,00 EUR and ACTE DE VENTE in their place.
        Modele("Attest.doc", "ATTESTATION\par Vendeur : [:1H_4]\par Prix : [:V_1]\par [ACTE]\par}")
        Modele("Lettre.doc", "LETTRE\par Monsieur [:2H_4]\par [ACTE]\par}")
        Dim lMessages As New List(Of String)

        Dim lPilote = QuandProduitsPrets(New Pilote(), 2, Sub(o)
                                                              o.cbToutSelectionner.Checked = True
                                                              Cliquer(o.btnImprimer)
                                                              Cliquer(o.btnFermer)
                                                          End Sub)

        Assert.Equal(2, MsgRao(MsgRao(lPilote, lMessages), lMessages).Lancer("SPROD||"))

        ' The print count is reported before the save question, and the order of this list checks
        ' that.
        Assert.Equal({"2 documents imprimés.", "Voulez vous enregistrer les documents?"}, lMessages)
        Dim lImprimes = Directory.GetFiles(mImprimante).Select(Function(f) File.ReadAllText(f, Latin1)).ToList()
        Assert.Equal(2, lImprimes.Count)
        ' Assert.Single on each text checks that each product was printed exactly once, not merely
        ' that two files exist.
        Assert.Single(lImprimes, Function(t) t.Contains("(Vendeur : DUPONT)"))
        Assert.Single(lImprimes, Function(t) t.Contains("(Monsieur MARTIN)"))
        Dim lAttestation As String = SurLeServeur("SP_1.doc")
        Assert.Contains("Vendeur : DUPONT", lAttestation)
        Assert.Contains("Prix : 250 000,00 EUR", lAttestation)
        Assert.Contains("ACTE DE VENTE", lAttestation)
        Assert.Contains("Monsieur MARTIN", SurLeServeur("SP_2.doc"))
        ' AVSP.txt is gone from the server after a completed run.
        Assert.False(File.Exists(Path.Combine(mSous3, "AVSP.txt")))
    End Sub

    <Fact>
    Public Sub SProdPdfEnvoieAussiChaqueProduitEnPdfSansAttendreLUtilisateur()
        Avsp("<SP_1>R|CREE|Attest.doc||Attestation|</SP_1>")
        Modele("Attest.doc", "ATTESTATION\par Vendeur : [:1H_4]\par [ACTE]\par}")

        ' With the PDF argument no window action is registered, so the run has to finish without
        ' any user step.
        Assert.Equal(1, New Pilote().Lancer("SPROD||PDF"))

        Dim lPdf As String = SurLeServeur("SP_1.pdf")
        Assert.StartsWith("%PDF", lPdf)
        Assert.Contains("(Vendeur : DUPONT)", lPdf)
        Assert.Contains("Vendeur : DUPONT", SurLeServeur("SP_1.doc"))
    End Sub

    <Fact>
    Public Sub UnProduitRouvertPuisModifieRepartAuServeurAvecLaModification()
        ' VISU with an empty template field: the product is reopened from the SP_1.doc already on
        ' the server instead of being built.
        Avsp("<SP_1>R|VISU|||Attestation|</SP_1>")
        File.WriteAllText(Path.Combine(mSous3, "SP_1.doc"), Entete & "ATTESTATION DEJA FAITE\par}", Latin1)
        Dim lPilote = QuandProduitsPrets(New Pilote(), 1, Sub(o)
                                                              ' The edit goes straight into Word's open document
                                                              ' through gTabDoc, standing in for the user typing.
                                                              RaoVB.ModSProd.gTabDoc(0).Content.InsertAfter("MENTION AJOUTEE")
                                                              ToutFermer(o)
                                                          End Sub)

        Assert.Equal(1, MsgRao(lPilote, New List(Of String)).Lancer("SPROD||"))

        Dim lProduit As String = SurLeServeur("SP_1.doc")
        Assert.Contains("ATTESTATION DEJA FAITE", lProduit)
        Assert.Contains("MENTION AJOUTEE", lProduit)
    End Sub

    ''' <summary>Un produit changé puis fermé dans Word sans être enregistré : la question de Fermer, Oui l'enregistre.</summary>
    <Fact>
    Public Sub UnProduitChangeFermeDansWordSansEnregistrerEstDemande()
        Avsp("<SP_1>R|VISU|||Attestation|</SP_1>")
        File.WriteAllText(Path.Combine(mSous3, "SP_1.doc"), Entete & "ATTESTATION DEJA FAITE\par}", Latin1)
        Dim lMessages As New List(Of String)
        Dim lPilote = QuandProduitsPrets(New Pilote(), 1, Sub(o)
                                                              RaoVB.ModSProd.gTabDoc(0).Content.InsertAfter("MENTION AJOUTEE")
                                                              ' Closing in Word without saving still leads to the
                                                              ' save question, and Yes sends the change.
                                                              RaoVB.ModSProd.gTabDoc(0).Close()
                                                          End Sub)

        Assert.Equal(1, MsgRao(lPilote, lMessages).Lancer("SPROD||"))

        Assert.Equal({"Voulez vous enregistrer les documents?"}, lMessages)
        Assert.Contains("MENTION AJOUTEE", SurLeServeur("SP_1.doc"))
    End Sub

    <Fact>
    Public Sub UnModeleDeLEtudeChoisiDansLaFenetreRemplaceLeProduit()
        Avsp("<SP_1>R|CREE|Attest.doc||Attestation|</SP_1>")
        Modele("Attest.doc", "ATTESTATION\par [ACTE]\par}")
        Dim lModeles As String = Path.Combine(Serveur, "rest_fichierClient", "Modele")
        Directory.CreateDirectory(lModeles)
        ' Study templates live in rest_fichierClient\Modele, separate from the SModel folder used
        ' by Modele.
        File.WriteAllText(Path.Combine(lModeles, "Notoriete.doc"), Entete & "ACTE DE NOTORIETE\par}", Latin1)
        Dim lPilote = QuandProduitsPrets(New Pilote(), 1, Sub(o)
                                                              Dim lFen = RaoVB.ModMain.gwNewRao
                                                              lFen.mnuModelesProd.PerformClick()
                                                              ' Choosing this template triggers the overwrite
                                                              ' confirmation, which
                                                              ' lPilote.Message(DialogResult.Yes) answers.
                                                              lFen.OngletModeleProd1.lbModelesEtude.SelectedItem = "Notoriete.doc"
                                                              Cliquer(lFen.OngletModeleProd1.btnUtiliserModele)
                                                              ' Puis, revenu aux produits, il les ferme.
                                                              Dim lPuis As New System.Windows.Forms.Timer With {.Interval = 500}
                                                              AddHandler lPuis.Tick, Sub()
                                                                                         lPuis.Dispose()
                                                                                         lFen.mnuProduits.PerformClick()
                                                                                         ToutFermer(o)
                                                                                     End Sub
                                                              lPuis.Start()
                                                          End Sub)

        Assert.Equal(1, MsgRao(lPilote.Message(DialogResult.Yes), New List(Of String)).Lancer("SPROD||"))

        Assert.Equal({"L'import écrasera le document en cours. Etes-vous sûr de vouloir poursuivre ?"}, lPilote.Messages)
        Dim lProduit As String = SurLeServeur("SP_1.doc")
        Assert.Contains("ACTE DE NOTORIETE", lProduit)
        Assert.DoesNotContain("ATTESTATION", lProduit)
    End Sub

    <Fact>
    Public Sub TProdFaitPointerLesLiensDesBiensVersLeCalcul()
        ' A D|CREE line with no template; the content comes from the SP_3 control file, which
        ' names the clause VID:LIEN.1.
        Avsp("<SP_3>D|CREE|||Clauses|</SP_3>")
        File.WriteAllText(Path.Combine(mSous3, "SP_3"), "VID:LIEN.1" & vbCrLf, Latin1)
        Dim lClause As String = Path.Combine(Serveur, "fichiers", "ZONE_PROGRAMME", "Clauses", "V", "VID", "LIEN.rtf")
        Directory.CreateDirectory(Path.GetDirectoryName(lClause))
        ' The clause holds hidden variable markers and HYPERLINK fields; after TPROD the asserted
        ' links point to calcul.doc and to :1H_4.1 with its type and code.
        File.WriteAllText(lClause, Entete & "{\v [CLAUSE]}Vendeur : {\v [:1H_4]}{\field{\*\fldinst HYPERLINK ""x"" \\o ""v""}{\fldrslt {\cf2 [:1H_4]}}}, " &
                                   "surface : {\v [:1B_800]}{\field{\*\fldinst HYPERLINK ""x"" \\o ""v""}{\fldrslt {\cf2 [:1B_800]}}}.\par}", Latin1)

        ' L'utilisateur ferme le produit dans Word.
        Assert.Equal(1, QuandProduitsPrets(New Pilote(), 1, Sub(o) RaoVB.ModMain.gMonWord.Documents("SP_3.doc").Close()).Lancer("TPROD||"))

        Dim lProduit As String = SurLeServeur("SP_3.doc")
        Assert.Contains("HYPERLINK ""calcul.doc""", lProduit)
        Assert.Contains("HYPERLINK "":1H_4.1&type=I&code=CL0001""", lProduit)
        Assert.Contains("DUPONT", lProduit)
    End Sub

    <Fact>
    Public Sub EdiFormRemplitLeFormulaireAvecLesValeursDeLActeEtLImprime()
        ' Builds an RTF FORMTEXT field named n whose displayed result starts as XXXX, to be
        ' replaced by the act value.
        Dim lChamp = Function(n As String) "{\field{\*\fldinst {FORMTEXT {\*\formfield{\*\ffname " & n & "}}}}{\fldrslt {\f0 XXXX}}}"
        Modele("VID_P.rtf", "FORMULAIRE\par Vendeur : " & lChamp("1H_4") & "\par Prix : " & lChamp("V_1") & "\par}")
        ' Une fois le formulaire imprimé, l'utilisateur le ferme dans Word.
        Call New Pilote().Executer(
            Sub()
                ' Polls until the form document is active and something was printed, then closes
                ' it in Word so that Main can return.
                Using lMinuterie As New System.Windows.Forms.Timer With {.Interval = 200}
                    AddHandler lMinuterie.Tick, Sub()
                                                    If RaoVB.ModMain.gDocName <> "FORM_VID_P.doc" OrElse Not Directory.Exists(mImprimante) Then Return
                                                    lMinuterie.Stop()
                                                    RaoVB.ModMain.gMonWord.Documents("FORM_VID_P.doc").Close()
                                                End Sub
                    ' gDocName is cleared first, so a value left by an earlier test cannot satisfy
                    ' the poll before EDIFORM opens its form.
                    RaoVB.ModMain.gDocName = ""
                    lMinuterie.Start()
                    RaoVB.ModMain.Main({"EDIFORM||||VID|P"})
                End Using
            End Sub)

        Dim lImprime As String = File.ReadAllText(Assert.Single(Directory.GetFiles(mImprimante)), Latin1)
        Assert.Contains("(Vendeur : DUPONT)", lImprime)
        Assert.Contains("(Prix : 250 000,00 EUR)", lImprime)
    End Sub

    <Fact>
    Public Sub DeuxFormulairesDuMemeModeleGardentChacunSesValeurs()
        Dim lChamp = Function(n As String) "{\field{\*\fldinst {FORMTEXT {\*\formfield{\*\ffname " & n & "}}}}{\fldrslt {\f0 XXXX}}}"
        Avsp("<SP_1>F|CREE|Form.rtf||Formulaire|</SP_1>", "<SP_2>F|CREE|Form.rtf||Formulaire|</SP_2>")
        Modele("Form.rtf", "FORMULAIRE\par Nom : " & lChamp("NOM") & "\par Prix : " & lChamp("PRIX") & "\par}")
        ' The SP_n files give each form its field values by tag; SP_2 has an empty PRIX, so any
        ' 120 000 in SP_2.doc would have to come from SP_1.
        File.WriteAllText(Path.Combine(mSous3, "SP_1"), "<NOM>DUPONT</NOM>" & vbCrLf & "<PRIX>120 000</PRIX>" & vbCrLf, Latin1)
        File.WriteAllText(Path.Combine(mSous3, "SP_2"), "<NOM>MARTIN</NOM>" & vbCrLf & "<PRIX></PRIX>" & vbCrLf, Latin1)

        Assert.Equal(2, MsgRao(QuandProduitsPrets(New Pilote(), 2, AddressOf ToutFermer), New List(Of String)).Lancer("SPROD||"))

        Assert.Contains("120 000", SurLeServeur("SP_1.doc"))
        Assert.Contains("MARTIN", SurLeServeur("SP_2.doc"))
        Assert.DoesNotContain("120 000", SurLeServeur("SP_2.doc"))
    End Sub

    <Fact>
    Public Sub UnModeleAbsentDuServeurFinitDansLeMessageDuCode()
        Avsp("<SP_1>R|CREE|Absent.doc||Attestation|</SP_1>")
        ' Deleting the file makes sure no earlier run left Absent.doc in the template folder.
        File.Delete(Path.Combine(mModeles, "Absent.doc"))
        Dim lPilote = MsgRao(QuandProduitsPrets(New Pilote().Message(), 1, AddressOf ToutFermer), New List(Of String))

        Assert.Equal(1, lPilote.Lancer("SPROD||"))

        ' The reported path is under the local Fichiers folder, not the server template folder,
        ' and the product still gets the act text.
        Assert.Equal({"Ouverture du modèle C:\Pelvimex\Authentic\Fichiers\Absent.doc impossible."}, lPilote.Messages)
        Assert.Contains("ACTE DE VENTE", SurLeServeur("SP_1.doc"))
    End Sub

End Class
