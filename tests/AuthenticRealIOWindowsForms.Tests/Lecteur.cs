/*
 * Changes the file-based card reader for a test and restores it afterwards. The constructor copies
 * the card folder into carte.test and remembers the typed PIN. Dispose deletes the card folder,
 * moves the copy back and rewrites the PIN, so each test must wrap its changes in a using block.
 * ModOpenTrust.VBDeInitSignActeOT is called at both ends. Dialogues runs an action and collects
 * the error dialogs it opens, so tests can assert on them instead of blocking.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ServiceRealOT;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AuthenticRealIOWindowsForms.Tests
{
    /// <summary>
    /// The card reader of the otspiapi stand-in ($RUN_FOLDER/C:/otspiapi) as a test changes it: the
    /// card inserted or not, another holder's certificate, the PIN typed. Put back as it was after.
    /// </summary>
    sealed class Lecteur : IDisposable
    {
        /// <summary>
        /// RUN_FOLDER must be set, or Path.Combine throws ArgumentNullException on the null value.
        /// </summary>
        static readonly string Dossier = Path.Combine(Environment.GetEnvironmentVariable("RUN_FOLDER"), "C:", "otspiapi");
        static readonly string Carte = Path.Combine(Dossier, "carte"), Sauvegarde = Path.Combine(Dossier, "carte.test");
        /// <summary>
        /// Read by the instance field initializer, so the PIN is captured before the constructor
        /// body runs and before any test calls Saisir.
        /// </summary>
        readonly string code = File.ReadAllText(Path.Combine(Dossier, "code-saisi.txt"));

        public Lecteur()
        {
            Directory.CreateDirectory(Sauvegarde);
            // Only the files directly in the card folder are saved, and overwrite is on, so a
            // carte.test left behind by an aborted run is replaced.
            foreach (string f in Directory.GetFiles(Carte)) File.Copy(f, Path.Combine(Sauvegarde, Path.GetFileName(f)), true);
            ModOpenTrust.VBDeInitSignActeOT();
        }

        public static string Dn => File.ReadAllText(Path.Combine(Carte, "dn.txt"));
        public static byte[] Donnee(string label) => File.ReadAllBytes(Path.Combine(Carte, label));

        public void RetirerCarte() => Directory.Delete(Carte, true);
        public void Saisir(string pin) => File.WriteAllText(Path.Combine(Dossier, "code-saisi.txt"), pin);
        public void Effacer(string label) => File.Delete(Path.Combine(Carte, label));
        public void Poser(string label, byte[] donnee) => File.WriteAllBytes(Path.Combine(Carte, label), donnee);

        /// <summary>Puts in the card of another holder (Cartes/nom.der and nom.dn.txt).</summary>
        public void CarteDe(string nom)
        {
            string dir = Path.Combine(Path.GetDirectoryName(typeof(Lecteur).Assembly.Location), "Cartes");
            File.Copy(Path.Combine(dir, nom + ".der"), Path.Combine(Carte, "certificat.der"), true);
            File.Copy(Path.Combine(dir, nom + ".dn.txt"), Path.Combine(Carte, "dn.txt"), true);
        }

        public void Dispose()
        {
            ModOpenTrust.VBDeInitSignActeOT();
            // Directory.Move fails if the target exists, so any changed card folder is deleted
            // first; after RetirerCarte it is already gone.
            if (Directory.Exists(Carte)) Directory.Delete(Carte, true);
            Directory.Move(Sauvegarde, Carte);
            File.WriteAllText(Path.Combine(Dossier, "code-saisi.txt"), code);
        }

        /// <summary>Runs action, reading ("message|details") and closing each error dialog (PopMsg) it opens.</summary>
        public static List<string> Dialogues(Action action)
        {
            var messages = new List<string>();
            // A Windows Forms timer ticks on the UI thread's message loop. A modal dialog opened
            // by the action runs its own loop, so Tick still fires while the action waits in that
            // dialog.
            using (var timer = new Timer { Interval = 200 })
            {
                timer.Tick += (s, e) =>
                {
                    // The open forms are copied with ToList because closing a form changes
                    // Application.OpenForms during the loop.
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Name == "PopMsg").ToList())
                    {
                        // The label and details text are joined with "|", which is the form the
                        // tests compare against.
                        messages.Add(f.Controls["LbMsg"].Text + "|" + f.Controls["TbDetails"].Text);
                        f.Close();
                    }
                };
                timer.Start();
                // Disposing the timer when the action returns stops the polling.
                action();
            }
            return messages;
        }
    }
}
