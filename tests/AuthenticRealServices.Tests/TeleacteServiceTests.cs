/*
 * Drives the message service through sending, fetching, counting, attachments, commit, LRA change
 * and release, and checks how its error replies surface. The constructor writes an act and a
 * 70,000-byte attachment under a fresh LRA name, so each test sees only its own mailbox. The first
 * test follows one message from start to end, and each assertion depends on the state left by the
 * previous call. The second test writes maintenance and unavailability marker files into the
 * server folder, which would disturb any test running at the same time, hence the assembly-wide
 * ban on parallel runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using Authentic.Real.Services;
using Authentic.Real.Services.Datas;
using Xunit;

// The tests share the server stand-in's folders (and its maintenance markers).
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AuthenticRealServices.Tests
{
    // Tele@ctes through TeleacteService against the stand-in (App.config points the settings at it);
    // each test has its own LRA and mailbox, so earlier runs' messages do not count.
    public class TeleacteServiceTests
    {
        /// <summary>
        /// This path is shared with ReferentielsTests.
        /// </summary>
        internal static readonly string Serveur = Path.Combine(Environment.GetEnvironmentVariable("RUN_FOLDER"), "server");
        static readonly string Dossier = Path.Combine(Serveur, "teleactes");

        readonly TeleacteService service = new TeleacteService();
        readonly string lcl = "LRA-" + Guid.NewGuid().ToString("N");
        /// <summary>
        /// Next(1000000, 9999999) returns 1000000 to 9999998, so the code is always ten digits, for
        /// example 3991234567.
        /// </summary>
        readonly string crpcen = "399" + new Random().Next(1000000, 9999999);
        readonly List<SendPart> parts;
        readonly byte[] acte = System.Text.Encoding.UTF8.GetBytes("<acte>Vente Dupont é</acte>");
        /// <summary>
        /// The cast wraps i*7 into a byte, for example 37*7 = 259 becomes 3, which gives binary
        /// content that is not text.
        /// </summary>
        readonly byte[] annexe = Enumerable.Range(0, 70000).Select(i => (byte)(i * 7)).ToArray();

        public TeleacteServiceTests()
        {
            ConfigHote.Charger();
            string tmp = @"C:\Pelvimex\Authentic\tmp\" + lcl;
            File.WriteAllBytes(tmp + ".xml", acte);
            File.WriteAllBytes(tmp + ".pdf", annexe);
            // The codes acte and annexe are the names later used to fetch each attachment.
            parts = new List<SendPart> { new SendPart("acte", new FileInfo(tmp + ".xml")), new SendPart("annexe", new FileInfo(tmp + ".pdf")) };
        }

        [Fact]
        public void MessageSentIsFetchedCommittedHandedToAnotherLraAndItsConversationReleased()
        {
            string conv = service.GetNewConversationId();
            // A null message id lets the service assign one. The second test passes its own id and
            // gets it back unchanged.
            string msg = service.SendMessage(conv, "DEPOT", null, crpcen, lcl, parts);
            Assert.True(File.Exists(Path.Combine(Dossier, "messages", msg, "pjs", "annexe")));

            GetResponse recu = service.Get("DEPOT", lcl);
            Assert.Equal(new[] { msg, conv, "DEPOT", crpcen }, new[] { recu.msg, recu.conv, recu.dmg, recu.balDest });
            Assert.Equal(new[] { "acte", "annexe" }, recu.pjs.Select(p => p.code));
            Assert.Equal(annexe.Length.ToString(), recu.pjs[1].size);
            using (var sha = SHA256.Create())
                Assert.Equal(string.Concat(sha.ComputeHash(annexe).Select(b => b.ToString("x2"))), recu.pjs[1].hash);
            // A single message type matches only that type, while the list overload accepts a
            // message of any listed type.
            Assert.Null(service.Get("AUTRE", lcl));
            Assert.Equal(msg, service.Get(new List<string> { "AUTRE", "DEPOT" }, lcl).msg);
            Assert.Equal(1, service.GetNombre(crpcen, new List<string> { "AUTRE", "DEPOT" }, lcl));
            // Appending a digit gives an unknown code, which counts as -1, not 0. Zero is the
            // count for a known mailbox with nothing pending, as seen after the commit.
            Assert.Equal(-1, service.GetNombre(crpcen + "0", "DEPOT", lcl));

            FileInfo recue = new FileInfo(@"C:\Pelvimex\Authentic\tmp\" + lcl + "_recue.pdf");
            // The same attachment is read three ways: into a file, as a byte array and as a
            // stream.
            Assert.True(service.GetAttachment(recue, msg, "annexe", lcl));
            Assert.Equal(annexe, File.ReadAllBytes(recue.FullName));
            Assert.Equal(acte, service.GetAttachment(msg, "acte", lcl));
            using (Stream flux = service.GetAttachmentStream(msg, "annexe", lcl))
            using (var copie = new MemoryStream())
            {
                flux.CopyTo(copie);
                Assert.Equal(annexe, copie.ToArray());
            }

            // After Commit the message is no longer returned by Get or counted by GetNombre.
            service.Commit(msg, lcl);
            Assert.Null(service.Get("DEPOT", lcl));
            Assert.Equal(0, service.GetNombre(crpcen, "DEPOT", lcl));

            string nouveau = lcl + "-NOUVEAU";
            // ChangeLra writes the new LRA into a server file named after the project, and the
            // committed message stays readable under the new LRA.
            service.ChangeLra(ProjetPlanete.TeleacteV4, lcl, nouveau);
            Assert.Equal(nouveau, File.ReadAllText(Path.Combine(Dossier, "lra", ProjetPlanete.TeleacteV4)));
            Assert.Equal(acte, service.GetAttachment(msg, "acte", nouveau));

            Assert.True(service.ReleaseRetours(ProjetPlanete.TeleacteV4, conv, msg, nouveau));
            // A second release of the same conversation and message returns false.
            Assert.False(service.ReleaseRetours(ProjetPlanete.TeleacteV4, conv, msg, nouveau));
        }

        [Fact]
        public void ServiceErrorsComeBackAsRestExceptionsOrPlaneteMessages()
        {
            RestException inconnue = Assert.Throws<RestException>(() => service.SendMessage("inconnue", "DEPOT", null, crpcen, lcl, parts));
            Assert.Equal(404, inconnue.StatusCode);
            Assert.Equal("404", inconnue.RestError.code);
            Assert.Equal("Conversation inconnue : inconnue", inconnue.RestError.message);
            RestException sansCrpcen = Assert.Throws<RestException>(() => service.GetNombre(null, "DEPOT", lcl));
            // ToString gives the status in parentheses followed by the error message.
            Assert.Equal("(400) : crpcen obligatoire", sansCrpcen.ToString());

            string conv = service.GetNewConversationId();
            string msg = service.SendMessage(conv, "DEPOT", "MSG-" + lcl, crpcen, lcl, parts);
            Assert.Equal("MSG-" + lcl, msg);

            string maintenance = Path.Combine(Dossier, "maintenance");
            File.WriteAllText(maintenance, "");
            try
            {
                // In maintenance the service raises status 270 with its own label, not a 404-style
                // error.
                RestException enMaintenance = Assert.Throws<RestException>(() => service.GetAttachment(msg, "acte", lcl));
                Assert.Equal(270, enMaintenance.StatusCode);
                Assert.Equal("Planete en maintenance", enMaintenance.StatusLib);
                FileInfo piece = new FileInfo(@"C:\Pelvimex\Authentic\tmp\" + lcl + "_maintenance.pdf");
                Assert.Throws<RestException>(() => service.GetAttachment(piece, msg, "acte", lcl));
                // A failed download into a file leaves no partial file behind.
                Assert.False(File.Exists(piece.FullName));
                RestException envoi = Assert.Throws<RestException>(() => service.SendMessage(conv, "DEPOT", null, crpcen, lcl, parts));
                Assert.Equal("270", envoi.RestError.code);
            }
            finally { File.Delete(maintenance); }

            string indisponible = Path.Combine(Dossier, "indisponible");
            File.WriteAllText(indisponible, "");
            try
            {
                // Unavailability comes back as a plain Exception, unlike maintenance, which gives
                // a RestException.
                Exception e = Assert.Throws<Exception>(() => service.GetNombre(crpcen, "DEPOT", lcl));
                Assert.Equal("Planete indisponible", e.Message);
            }
            finally { File.Delete(indisponible); }
            // Once the marker is gone, the message sent earlier in this test is counted again, so
            // the service recovers without any reset.
            Assert.Equal(1, service.GetNombre(crpcen, "DEPOT", lcl));
        }
    }
}
