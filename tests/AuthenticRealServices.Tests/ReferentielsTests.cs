/*
 * Checks the SPF information request and the reference-list readers by writing files into the
 * server folders under RUN_FOLDER, calling the services and comparing what comes back. Each test
 * tags its content with a fresh id, so files left by earlier runs cannot produce a match. Deleting
 * a file or writing a marker file puts the server side into an error case. Markers are removed in
 * finally blocks so later tests are unaffected.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using Authentic.Real.Services;
using Authentic.Real.Services.Safer;
using Xunit;

namespace AuthenticRealServices.Tests
{
    // The SPF request and the DGFiP and SAFER reference files, against the stand-in's folders.
    public class ReferentielsTests
    {
        /// <summary>
        /// These paths are built from TeleacteServiceTests.Serveur, so RUN_FOLDER must be set, or
        /// type initialization fails on a null path.
        /// </summary>
        static readonly string Spf = Path.Combine(TeleacteServiceTests.Serveur, "spf");
        static readonly string Dgfip = Path.Combine(TeleacteServiceTests.Serveur, "referentiel", "dgfip");
        static readonly string Safer = Path.Combine(TeleacteServiceTests.Serveur, "referentiel", "safer");
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own id.
        /// </summary>
        readonly string id = Guid.NewGuid().ToString("N");

        /// <summary>
        /// Calling the empty Charger forces ConfigHote's static constructor to run once, before any
        /// service reads its settings.
        /// </summary>
        public ReferentielsTests() { ConfigHote.Charger(); }

        [Fact]
        public void DemandeInformationSpfReturnsTheServiceJsonAndThrowsOnAServerError()
        {
            string json = "{\"services\":[{\"code\":\"" + id + "\",\"libelle\":\"SPF de Lyon 1\"}]}";
            File.WriteAllText(Path.Combine(Spf, "informationsSPF.json"), json);
            // The demandes folder keeps requests from earlier runs, so the test counts them first
            // and then checks that exactly one was added.
            int avant = Directory.Exists(Path.Combine(Spf, "demandes")) ? Directory.GetFiles(Path.Combine(Spf, "demandes")).Length : 0;

            Assert.Equal(json, new SpfService().DemandeInformationSpf());
            string[] demandes = Directory.GetFiles(Path.Combine(Spf, "demandes"));
            Assert.Equal(avant + 1, demandes.Length);
            // The last name in sorted order is taken as the new request, which holds only if
            // request file names sort by creation time.
            Array.Sort(demandes);
            // The timestamp is whole seconds, written as .000 with a +0000 offset.
            Assert.Matches(new Regex(@"^\{""horodatageDemande"":""\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d\.000\+0000""\}$"), File.ReadAllText(demandes[demandes.Length - 1]));

            string indisponible = Path.Combine(Spf, "indisponible");
            // The marker's text is expected word for word at the end of the ServiceUnavailable
            // error message.
            File.WriteAllText(indisponible, "arret " + id);
            try
            {
                // Assert.Throws matches the exact type, so the service must throw a plain
                // Exception, not a subclass.
                Exception e = Assert.Throws<Exception>(() => new SpfService().DemandeInformationSpf());
                Assert.Equal("Erreur d'accès au service (ServiceUnavailable) : arret " + id, e.Message);
            }
            finally { File.Delete(indisponible); }
        }

        [Fact]
        public void DgfipListsLandWhereAskedAndAMissingOneFails()
        {
            Directory.CreateDirectory(Dgfip);
            File.WriteAllText(Path.Combine(Dgfip, "communes.xml"), "<communes><commune insee=\"69123\">" + id + "</commune></communes>");
            string dest = @"C:\Pelvimex\Authentic\tmp\communes_" + id + ".xml";
            Assert.True(new Commune().GetListe(dest));
            Assert.Contains(id, File.ReadAllText(dest));

            // The two DGFiP readers fail differently: a missing spf.xml makes Spf.GetListe return
            // false, while a missing communes.xml makes Commune.GetListe throw with 404 in the
            // message.
            File.Delete(Path.Combine(Dgfip, "spf.xml"));
            dest = @"C:\Pelvimex\Authentic\tmp\spf_" + id + ".xml";
            Assert.False(new Authentic.Real.Services.Spf().GetListe(dest));
            File.WriteAllText(Path.Combine(Dgfip, "spf.xml"), "<spfs><spf code=\"6904P01\">" + id + "</spf></spfs>");
            Assert.True(new Authentic.Real.Services.Spf().GetListe(dest));
            Assert.Contains(id, File.ReadAllText(dest));

            File.Delete(Path.Combine(Dgfip, "communes.xml"));
            Exception e = Assert.Throws<Exception>(() => new Commune().GetListe(dest));
            Assert.Contains("404", e.Message);
        }

        [Fact]
        public void SaferReferentialsAreReadAndAnUnreachableOneIsEmpty()
        {
            Directory.CreateDirectory(Safer);
            File.WriteAllText(Path.Combine(Safer, ReferentielSafer.FichierTarifDtr), "<tarifs>" + id + "</tarifs>");
            // The non-ASCII text checks that the content comes back with its encoding intact.
            File.WriteAllText(Path.Combine(Safer, ReferentielSafer.FichierEligible), "<eligibles>Côte-d'Or " + id + "</eligibles>");
            File.WriteAllText(Path.Combine(Safer, ReferentielSafer.FichierDepartement), "<departements>" + id + "</departements>");
            var referentiel = new ReferentielSafer();

            Assert.Equal("<tarifs>" + id + "</tarifs>", referentiel.GetTarifDtr());
            Assert.Equal("<eligibles>Côte-d'Or " + id + "</eligibles>", referentiel.GetEligible());
            Assert.Equal("<departements>" + id + "</departements>", referentiel.GetDepartement());

            File.Delete(Path.Combine(Safer, ReferentielSafer.FichierDepartement));
            // The same instance is reused, so GetDepartement reads the server again instead of
            // returning its earlier value, and a missing file yields an empty string.
            Assert.Equal("", referentiel.GetDepartement());
        }
    }
}
