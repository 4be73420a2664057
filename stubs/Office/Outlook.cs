// Stand-in for Outlook's interop types (Microsoft.Office.Interop.Outlook), with only the members the
// programs call. There is no Outlook: the mailbox is a folder of the run tree, $RUN_FOLDER/outlook
// (./outlook when RUN_FOLDER is not set):
//   <Box>/<EntryID>/mail.txt   one mail: "Key: value" lines (Subject, From, To, Received as
//                              dd/MM/yyyy HH:mm:ss, FlagIcon, FlagStatus), a blank line, the body
//   <Box>/<EntryID>/pj/*       its attachments
//   selection.txt              the EntryIDs selected in the explorer, one a line
// Boxes: Inbox (received), Sent (what Send writes), Deleted (where Delete moves a mail).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlItemType { olMailItem = 0 }
    public enum OlFlagIcon { olNoFlagIcon = 0, olPurpleFlagIcon = 1, olOrangeFlagIcon = 2, olGreenFlagIcon = 3, olYellowFlagIcon = 4, olBlueFlagIcon = 5, olRedFlagIcon = 6 }
    public enum OlFlagStatus { olNoFlag = 0, olFlagComplete = 1, olFlagMarked = 2 }

    [ProgId("Outlook.Application")]
    public class Application
    {
        internal static string Racine
        {
            get { return Path.Combine(Environment.GetEnvironmentVariable("RUN_FOLDER") ?? ".", "outlook"); }
        }

        public NameSpace Session { get { return new NameSpace(); } }
        public NameSpace GetNamespace(string Type) { return Session; }
        public Explorer ActiveExplorer() { return new Explorer(); }
        public object CreateItem(OlItemType ItemType) { return new MailItem(); }
    }

    public class NameSpace
    {
        public object GetItemFromID(string EntryIDItem, object EntryIDStore = null)
        {
            if (!string.IsNullOrEmpty(EntryIDItem) && Directory.Exists(Application.Racine))
                foreach (string boite in Directory.GetDirectories(Application.Racine))
                    if (File.Exists(Path.Combine(boite, EntryIDItem, "mail.txt")))
                        return new MailItem(Path.Combine(boite, EntryIDItem));
            throw new COMException("The operation failed. An object could not be found.", unchecked((int)0x8004010F));
        }
    }

    public class Explorer
    {
        public Selection Selection { get { return new Selection(); } }
    }

    public class Selection : IEnumerable
    {
        readonly List<MailItem> items = new List<MailItem>();

        internal Selection()
        {
            string fichier = Path.Combine(Application.Racine, "selection.txt");
            if (File.Exists(fichier))
                foreach (string id in File.ReadAllLines(fichier).Select(l => l.Trim()).Where(l => l != ""))
                    items.Add((MailItem)new NameSpace().GetItemFromID(id));
        }

        public int Count { get { return items.Count; } }
        public object this[object Index] { get { return items[Convert.ToInt32(Index) - 1]; } }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class MailItem
    {
        string dossier;
        readonly List<string> ajouts = new List<string>();

        internal MailItem() { }
        internal MailItem(string dossier)
        {
            this.dossier = dossier;
            string[] lignes = File.ReadAllLines(Path.Combine(dossier, "mail.txt"), Encoding.UTF8);
            int i = 0;
            for (; i < lignes.Length && lignes[i] != ""; i++)
            {
                int p = lignes[i].IndexOf(':');
                if (p < 0) continue;
                string cle = lignes[i].Substring(0, p).Trim(), valeur = lignes[i].Substring(p + 1).Trim();
                switch (cle)
                {
                    case "Subject": Subject = valeur; break;
                    case "From": SenderName = valeur; break;
                    case "To": To = valeur; break;
                    case "Received": ReceivedTime = DateTime.ParseExact(valeur, "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture); break;
                    case "FlagIcon": FlagIcon = (OlFlagIcon)int.Parse(valeur); break;
                    case "FlagStatus": FlagStatus = (OlFlagStatus)int.Parse(valeur); break;
                }
            }
            Body = string.Join("\n", lignes.Skip(i + 1));
        }

        public string EntryID { get { return dossier == null ? null : Path.GetFileName(dossier); } }
        public string Subject { get; set; } = "";
        public string SenderName { get; set; } = "";
        public string To { get; set; } = "";
        public string Body { get; set; } = "";
        public DateTime ReceivedTime { get; set; }
        public OlFlagIcon FlagIcon { get; set; }
        public OlFlagStatus FlagStatus { get; set; }
        public Attachments Attachments { get { return new Attachments(this); } }

        internal string DossierPj { get { return dossier == null ? null : Path.Combine(dossier, "pj"); } }
        internal List<string> Ajouts { get { return ajouts; } }

        /// <summary>Writes the mail into its folder (a new mail goes into the box given).</summary>
        void Ecrire(string boite)
        {
            if (dossier == null)
                dossier = Path.Combine(Application.Racine, boite, Guid.NewGuid().ToString("N").ToUpperInvariant());
            Directory.CreateDirectory(dossier);
            var texte = new StringBuilder();
            texte.Append("Subject: " + Subject + "\n").Append("From: " + SenderName + "\n").Append("To: " + To + "\n")
                 .Append("Received: " + ReceivedTime.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) + "\n")
                 .Append("FlagIcon: " + (int)FlagIcon + "\n").Append("FlagStatus: " + (int)FlagStatus + "\n\n").Append(Body);
            File.WriteAllText(Path.Combine(dossier, "mail.txt"), texte.ToString(), new UTF8Encoding(false));
            foreach (string source in ajouts)
            {
                Directory.CreateDirectory(DossierPj);
                File.Copy(source, Path.Combine(DossierPj, Path.GetFileName(source)), true);
            }
            ajouts.Clear();
        }

        public void Save() { Ecrire("Drafts"); }

        public void Send()
        {
            if (string.IsNullOrWhiteSpace(To)) throw new COMException("Outlook does not recognize one or more names.");
            if (dossier != null) throw new COMException("The item has been moved or deleted.");
            ReceivedTime = DateTime.Now;
            Ecrire("Sent");
        }

        public void Delete()
        {
            string corbeille = Path.Combine(Application.Racine, "Deleted");
            Directory.CreateDirectory(corbeille);
            Directory.Move(dossier, Path.Combine(corbeille, EntryID));
            dossier = Path.Combine(corbeille, EntryID);
        }
    }

    public class Attachments : IEnumerable
    {
        readonly MailItem mail;
        internal Attachments(MailItem mail) { this.mail = mail; }

        List<Attachment> Liste()
        {
            var liste = new List<Attachment>();
            if (mail.DossierPj != null && Directory.Exists(mail.DossierPj))
                liste.AddRange(Directory.GetFiles(mail.DossierPj).OrderBy(f => f, StringComparer.Ordinal).Select(f => new Attachment(f)));
            liste.AddRange(mail.Ajouts.Select(f => new Attachment(f)));
            return liste;
        }

        public int Count { get { return Liste().Count; } }
        public Attachment this[object Index] { get { return Liste()[Convert.ToInt32(Index) - 1]; } }
        public IEnumerator GetEnumerator() { return Liste().GetEnumerator(); }

        public Attachment Add(object Source, object Type = null, object Position = null, object DisplayName = null)
        {
            string chemin = Source.ToString();
            if (!File.Exists(chemin)) throw new COMException("Cannot find this file. Verify the path and file name are correct.");
            mail.Ajouts.Add(chemin);
            return new Attachment(chemin);
        }
    }

    public class Attachment
    {
        readonly string chemin;
        internal Attachment(string chemin) { this.chemin = chemin; }
        public string FileName { get { return Path.GetFileName(chemin); } }
        public void SaveAsFile(string Path) { File.Copy(chemin, Path, true); }
    }
}
