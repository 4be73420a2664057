/*
 * Tests OpenTrustManager signing sessions, DemoManager and the SignTool form against the card
 * reader. Each test runs inside a Lecteur so that card and PIN changes are undone. Session opens a
 * session with place details. Signature finds an XML-DSig signature by its Id inside the element
 * it signs, and Signataire reads its X509SubjectName so the signer can be compared with
 * Lecteur.Dn. Calls that may show an error are wrapped in Lecteur.Dialogues, so a test can assert
 * that no dialog opened or compare the exact texts.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Authentic.Real.IO.Windows.Forms;
using Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce;
using Xunit;

namespace AuthenticRealIOWindowsForms.Tests
{
    /// <summary>Jobs 3 to 7: the signing session, signatures, card images, DemoManager and SignTool.</summary>
    public class SignatureTests
    {
        static readonly XNamespace Ds = "http://www.w3.org/2000/09/xmldsig#";
        /// <summary>
        /// Fichier writes into this folder without creating it, so it must already exist under
        /// RUN_FOLDER.
        /// </summary>
        static readonly string Dossier = Path.Combine(Environment.GetEnvironmentVariable("RUN_FOLDER"), "C:", "Pelvimex", "Authentic", "tmp");

        static string Fichier(string nom, string contenu)
        {
            string chemin = Path.Combine(Dossier, nom);
            File.WriteAllText(chemin, contenu);
            return chemin;
        }

        /// <summary>The signature with that Id inside the element whose Id is node, or null.</summary>
        static XElement Signature(XDocument doc, string node, string id)
        {
            // Only direct children of the signed element are searched. By convention, the element
            // with Id "sigFlux-Ori" holds the signature with Id "sigFlux".
            return doc.Descendants().Where(e => (string)e.Attribute("Id") == node).Elements(Ds + "Signature")
                .FirstOrDefault(s => (string)s.Attribute("Id") == id);
        }

        /// <summary>
        /// Single fails the test if the signature has no subject name or more than one.
        /// </summary>
        static string Signataire(XElement signature) => signature.Descendants(Ds + "X509SubjectName").Single().Value;

        static OpenTrustManager Session(out int code)
        {
            var manager = new OpenTrustManager();
            IntPtr dn = IntPtr.Zero;
            int notaire = -1;
            // The place values end up inside the signature: the flux test finds "Lyon" there. The
            // result code is passed back through code.
            code = manager.InitSignature(1, ref dn, 0, ref notaire, "FR", "Lyon", "69002");
            return manager;
        }

        [Fact]
        public void InitSignature_OuvreLaSessionDuNotaire()
        {
            using (new Lecteur())
            {
                var manager = new OpenTrustManager();
                IntPtr dn = IntPtr.Zero;
                int notaire = -1;
                int code = -1;
                // Running the call inside Dialogues closes any error dialog instead of leaving the
                // test blocked, and an empty list means none opened.
                Assert.Empty(Lecteur.Dialogues(() => code = manager.InitSignature(1, ref dn, 0, ref notaire)));
                Assert.Equal(0, code);
                Assert.Equal(Lecteur.Dn, manager.UserDn);
                Assert.Equal(E_EtatSessionSignature.InitialiseNotaire, manager.Etat);
                // The session sets notaire to 1 for a notary card.
                Assert.Equal(1, notaire);
            }
        }

        [Fact]
        public void InitSignature_CodePinFaux_RendLErreurDuMiddlewareEtLaSignale()
        {
            using (var lecteur = new Lecteur())
            {
                // A wrong PIN is typed before the session opens, so the middleware rejects it.
                lecteur.Saisir("0000");
                int code = 0;
                var dialogues = Lecteur.Dialogues(() => Session(out code));
                Assert.Equal(0x50000, code);
                // The dialog text is the message and its details joined with "|".
                Assert.Equal(new[] { "Le code pin n'est pas correct.|Code PIN incorrect." }, dialogues);
            }
        }

        [Fact]
        public void Signe_FluxNoeudEtTexte_PuisRelitLeSignataire()
        {
            using (new Lecteur())
            {
                OpenTrustManager manager = null;
                int code = -1;
                Assert.Empty(Lecteur.Dialogues(() => manager = Session(out code)));
                Assert.Equal(0, code);

                string flux = Fichier("flux.xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\r\n<Depot><Flux Id=\"sigFlux-Ori\"><Acte>Vente</Acte></Flux></Depot>");
                string fluxSigne = Path.Combine(Dossier, "flux_signe.xml");
                // Returns 0 on success and writes the signed copy to the second path, leaving the
                // source file as it was.
                Assert.Equal(0, manager.SignerFluxDepot(flux, fluxSigne));
                XElement signature = Signature(XDocument.Load(fluxSigne), "sigFlux-Ori", "sigFlux");
                Assert.Equal(Lecteur.Dn, Signataire(signature));
                Assert.Contains("Lyon", signature.ToString());
                // ExtractDN reads the signer back from the signed file.
                Assert.Equal(Lecteur.Dn, manager.ExtractDN(new FileInfo(fluxSigne)));

                string acte = Fichier("acte.xml", "<Acte>\r\n  <Corps Id=\"sigActe-Ori\">\r\n    <table-cell />\r\n  </Corps>\r\n</Acte>");
                string acteSigne = Path.Combine(Dossier, "acte_signe.xml");
                Assert.Equal(0, manager.SignerNoeud(1, "sigActe", acte, acteSigne));
                // SignerNoeud also rewrites the source file: the self-closing table-cell no longer
                // appears there after signing.
                Assert.DoesNotContain("<table-cell />", File.ReadAllText(acte));
                Assert.Equal(Lecteur.Dn, Signataire(Signature(XDocument.Load(acteSigne), "sigActe-Ori", "sigActe")));
                // LF line ends, markup before the tag: only the indentation goes before the close tag.
                File.WriteAllText(acte, "<Acte>\n  <Corps Id=\"sigActe-Ori\"><table-cell /></Corps>\n</Acte>");
                Assert.Equal(0, manager.SignerNoeud(1, "sigActe", acte, acteSigne));
                // Here "<table-cell />" becomes "<table-cell>\r\n  </table-cell>": a CRLF, then
                // the two spaces of the Corps line's indentation. The file's own LF line ends stay
                // as they were.
                Assert.Equal("<Acte>\n  <Corps Id=\"sigActe-Ori\"><table-cell>\r\n  </table-cell></Corps>\n</Acte>", File.ReadAllText(acte));

                // Signer works on text and returns the signed text. Its first argument appears as
                // the ClaimedRole.
                string texte = manager.Signer("Notaire", "SigREAL_TEACTE_NOTAIRE", "<Demande><Objet Id=\"objet\">Réquisition</Objet></Demande>", "objet", "sigObjet");
                signature = Signature(XDocument.Parse(texte), "objet", "sigObjet");
                Assert.Contains("<xad:ClaimedRole>Notaire</xad:ClaimedRole>", signature.ToString());
                Assert.Contains("Réquisition", texte);
            }
        }

        [Fact]
        public void ExtractDN_DocumentNonSigne_RendLeCodeDErreur()
        {
            using (new Lecteur())
            {
                string doc = Fichier("nonsigne.xml", "<Depot><Flux Id=\"sigFlux-Ori\" /></Depot>");
                string dn = null;
                var dialogues = Lecteur.Dialogues(() => dn = new OpenTrustManager().ExtractDN(new FileInfo(doc)));
                // The error code comes back as decimal text, "196609", in place of a DN.
                Assert.Equal(0x30001.ToString(), dn);
                Assert.Single(dialogues);
            }
        }

        [Fact]
        public void LitLeSceauEtLaSignatureManuscriteDeLaCarte()
        {
            using (var lecteur = new Lecteur())
            {
                OpenTrustManager manager = Session(out int code);
                Assert.Equal(Lecteur.Donnee("SCEAU"), manager.GetSceau());
                // GetSceau also writes the image to Fichiers/ImageDuSceau.gif, beside the tmp
                // folder.
                Assert.Equal(Lecteur.Donnee("SCEAU"), File.ReadAllBytes(Path.Combine(Dossier, "..", "Fichiers", "ImageDuSceau.gif")));
                Assert.Equal(Lecteur.Donnee("GRAPHSIG"), manager.GetSignature());

                lecteur.Effacer("SCEAU");
                // Starting from a non-null array means Assert.Null proves that GetSceau returned
                // null.
                byte[] sceau = new byte[0];
                var dialogues = Lecteur.Dialogues(() => sceau = manager.GetSceau());
                Assert.Null(sceau);
                Assert.StartsWith("Les données (sceau, signature ou cachet) n'ont pas été trouvées.|", Assert.Single(dialogues));
            }
        }

        [Fact]
        public void DemoManager_SigneSansCarte()
        {
            using (var lecteur = new Lecteur())
            {
                // DemoManager is expected to work with no card in the reader.
                lecteur.RetirerCarte();
                var manager = new DemoManager();
                IntPtr dn = IntPtr.Zero;
                int notaire = 0;
                Assert.Equal(0, manager.InitSignature(0, ref dn, 0, ref notaire));
                Assert.StartsWith("CN=NOTAIRE_DEMO Pelvimex (3990050001)", manager.UserDn);
                Assert.Equal(E_EtatSessionSignature.InitialiseCcollaborateur, manager.Etat);
                string flux = Fichier("demo.xml", "<Depot />");
                Assert.Equal(0, manager.SignerFluxDepot(flux, flux + ".signe"));
                // The demo "signature" copies the content unchanged.
                Assert.Equal("<Depot />", File.ReadAllText(flux + ".signe"));
                Assert.Equal("<Depot />", manager.Signer("Notaire", "SigREAL_TEACTE_NOTAIRE", "<Depot />", "n", "s"));
                // ExtractDN gives the session DN even for a file that was never signed.
                Assert.Equal(manager.UserDn, manager.ExtractDN(new FileInfo(flux)));
                Assert.Equal(2, manager.GetSceau().Length);
            }
        }

        [Fact]
        public void SignTool_SigneLeNoeudDuFichier()
        {
            using (new Lecteur())
            using (var outil = new SignTool())
            {
                string depot = Fichier("DEPOT.xml", "<DEPOT><Acte Id=\"sigActe-Ori\"><Objet>Dépôt</Objet></Acte></DEPOT>");
                outil.Controls["tbFichier"].Text = depot;
                outil.Controls["tbNoeud"].Text = "sigActe";
                // Button.PerformClick only raises Click when the button can be selected, which
                // needs its form to be shown.
                outil.Show();
                Assert.Empty(Lecteur.Dialogues(() => ((Button)outil.Controls["btnSigner"]).PerformClick()));
                outil.Close();
                // SignTool writes its output beside the input, named with "_Signe" added before
                // the extension.
                XElement signature = Signature(XDocument.Load(Path.Combine(Dossier, "DEPOT_Signe.xml")), "sigActe-Ori", "sigActe");
                Assert.Equal(Lecteur.Dn, Signataire(signature));
            }
        }
    }
}
