// Stand-in for Outlook's interop types (Microsoft.Office.Interop.Outlook), with only the members the
// programs call. There is no Outlook: the mailbox is a folder of the run tree, $RUN_FOLDER/outlook
// (./outlook when RUN_FOLDER is not set):
//   <Box>/<EntryID>/mail.txt   one mail: "Key: value" lines (Subject, From, To, Received as
//                              dd/MM/yyyy HH:mm:ss, FlagIcon, FlagStatus), a blank line, the body
//   <Box>/<EntryID>/pj/*       its attachments
//   selection.txt              the EntryIDs selected in the explorer, one a line
//   displayed.txt              what Display showed, one a line: the folder or the item's folder
//   <Box>/<EntryID>/appointment.txt, task.txt   an appointment, a task: "Key: value" lines (a user
//                              property as "User.Name: value"), a blank line, the body
//   <Box>/form.txt             the folder's form: the lines a new item of the folder starts with
//   <Mailbox>/<Box>/...        the default folders of another mailbox shared with this one
// Boxes: Inbox (received), Outbox, Calendar, Tasks, Sent (what Send writes), Deleted (where Delete
// moves a mail), Drafts (what Save writes). Display writes the item shown into its folder.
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
    public enum OlDefaultFolders { olFolderOutbox = 4, olFolderInbox = 6, olFolderCalendar = 9, olFolderTasks = 13 }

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

        /// <summary>Notes in displayed.txt the folder or item that Outlook shows.</summary>
        internal static void Afficher(string dossier)
        {
            Directory.CreateDirectory(Racine);
            File.AppendAllText(Path.Combine(Racine, "displayed.txt"), Path.GetFullPath(dossier).Substring(Path.GetFullPath(Racine).Length + 1) + "\n");
        }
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

        public Recipient CreateRecipient(string RecipientName) { return new Recipient(RecipientName); }
        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType) { return new MAPIFolder(Application.Racine, FolderType); }

        /// <summary>A default folder of the recipient's mailbox, the folder outlook/&lt;recipient name&gt;.</summary>
        public MAPIFolder GetSharedDefaultFolder(Recipient Recipient, OlDefaultFolders FolderType)
        {
            string boite = Path.Combine(Application.Racine, Recipient.Name.Trim());
            if (Recipient.Name.Trim() == "" || !Directory.Exists(boite))
                throw new COMException("The operation failed. An object could not be found.", unchecked((int)0x8004010F));
            return new MAPIFolder(boite, FolderType);
        }
    }

    public class Recipient
    {
        internal Recipient(string name) { Name = name ?? ""; }
        public string Name { get; }
    }

    public class MAPIFolder
    {
        readonly string dossier;
        readonly OlDefaultFolders type;
        internal MAPIFolder(string boite, OlDefaultFolders type)
        {
            dossier = Path.Combine(boite, type.ToString().Substring("olFolder".Length));
            this.type = type;
        }

        public string Name { get { return Path.GetFileName(dossier); } }
        public Items Items { get { return new Items(dossier, type); } }
        public void Display() { Application.Afficher(dossier); }
    }

    /// <summary>The items of a folder, in the order of their EntryIDs.</summary>
    public class Items : IEnumerable
    {
        readonly string dossier;
        readonly OlDefaultFolders type;
        internal Items(string dossier, OlDefaultFolders type) { this.dossier = dossier; this.type = type; }

        List<object> Liste()
        {
            var liste = new List<object>();
            if (Directory.Exists(dossier))
                foreach (string d in Directory.GetDirectories(dossier).OrderBy(d => d, StringComparer.Ordinal))
                    if (File.Exists(Path.Combine(d, "mail.txt"))) liste.Add(new MailItem(d));
                    else if (File.Exists(Path.Combine(d, AppointmentItem.Fichier))) liste.Add(new AppointmentItem(dossier, d));
                    else if (File.Exists(Path.Combine(d, TaskItem.Fichier))) liste.Add(new TaskItem(dossier, d));
            return liste;
        }

        public int Count { get { return Liste().Count; } }
        public object Item(object Index) { return Liste()[Convert.ToInt32(Index) - 1]; }
        public IEnumerator GetEnumerator() { return Liste().GetEnumerator(); }

        /// <summary>A new item of the folder's kind, written into the folder when it is displayed.</summary>
        public object Add(object Type = null)
        {
            switch (type)
            {
                case OlDefaultFolders.olFolderCalendar: return new AppointmentItem(dossier, null);
                case OlDefaultFolders.olFolderTasks: return new TaskItem(dossier, null);
                default: return new MailItem { Boite = dossier };
            }
        }
    }

    /// <summary>An appointment or a task: its "Key: value" lines and its body, in its folder.</summary>
    public abstract class Element
    {
        readonly string boite, fichier;
        string dossier;
        internal readonly List<string[]> Champs = new List<string[]>();
        string corps = "";

        internal Element(string boite, string dossier, string fichier)
        {
            this.boite = boite;
            this.dossier = dossier;
            this.fichier = fichier;
            // A new item starts from the form of its folder (form.txt, the same lines): the fields
            // that the folder gives its items.
            string source = dossier == null ? Path.Combine(boite, "form.txt") : Path.Combine(dossier, fichier);
            if (!File.Exists(source)) return;
            string[] lignes = File.ReadAllLines(source, Encoding.UTF8);
            int i = 0;
            for (; i < lignes.Length && lignes[i] != ""; i++)
            {
                int p = lignes[i].IndexOf(':');
                if (p > 0) Champs.Add(new[] { lignes[i].Substring(0, p).Trim(), lignes[i].Substring(p + 1).Trim() });
            }
            corps = string.Join("\n", lignes.Skip(i + 1));
        }

        public string EntryID { get { return dossier == null ? "" : Path.GetFileName(dossier); } }
        public UserProperties UserProperties { get { return new UserProperties(this); } }

        /// <summary>Shows the item: it is written into its folder as it stands and noted in displayed.txt.</summary>
        public void Display()
        {
            if (dossier == null) dossier = Path.Combine(boite, Guid.NewGuid().ToString("N").ToUpperInvariant());
            Directory.CreateDirectory(dossier);
            File.WriteAllText(Path.Combine(dossier, fichier), string.Concat(Champs.Select(c => c[0] + ": " + c[1] + "\n")) + "\n" + corps, new UTF8Encoding(false));
            Application.Afficher(dossier);
        }
    }

    public class AppointmentItem : Element
    {
        internal const string Fichier = "appointment.txt";
        internal AppointmentItem(string boite, string dossier) : base(boite, dossier, Fichier) { }
    }

    public class TaskItem : Element
    {
        internal const string Fichier = "task.txt";
        internal TaskItem(string boite, string dossier) : base(boite, dossier, Fichier) { }
    }

    /// <summary>The item's own fields, the "User.Name" lines of its file.</summary>
    public class UserProperties
    {
        readonly Element element;
        internal UserProperties(Element element) { this.element = element; }

        public int Count { get { return element.Champs.Count(c => c[0].StartsWith("User.")); } }

        /// <summary>The field of that name, or Nothing when the item has none.</summary>
        public UserProperty this[object Index]
        {
            get
            {
                string[] champ = element.Champs.FirstOrDefault(c => c[0] == "User." + Index);
                return champ == null ? null : new UserProperty(champ);
            }
        }
    }

    public class UserProperty
    {
        readonly string[] champ;
        internal UserProperty(string[] champ) { this.champ = champ; }
        public string Name { get { return champ[0].Substring("User.".Length); } }
        public object Value { get { return champ[1]; } set { champ[1] = Convert.ToString(value); } }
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
        /// <summary>The folder a new mail goes into when it is saved.</summary>
        internal string Boite = Path.Combine(Application.Racine, "Drafts");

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
                dossier = Path.Combine(boite, Guid.NewGuid().ToString("N").ToUpperInvariant());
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

        public void Save() { Ecrire(Boite); }

        /// <summary>Shows the mail: it is written into its folder as it stands and noted in displayed.txt.</summary>
        public void Display()
        {
            Ecrire(Boite);
            Application.Afficher(dossier);
        }

        public void Send()
        {
            if (string.IsNullOrWhiteSpace(To)) throw new COMException("Outlook does not recognize one or more names.");
            if (dossier != null) throw new COMException("The item has been moved or deleted.");
            ReceivedTime = DateTime.Now;
            Ecrire(Path.Combine(Application.Racine, "Sent"));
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
