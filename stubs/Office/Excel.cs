// Stand-in for Excel's interop types (Microsoft.Office.Interop.Excel), with only the members the
// programs call. There is no Excel: a workbook is the file it is opened from, kept in memory and
// written back by Save. Its sheet is that file's text, a row a line and its cells separated by
// tabs; a file whose cells nobody changed is written back byte for byte. Close raises the
// workbook's BeforeClose, then the application's WorkbookBeforeClose, both sharing one Cancel; a
// handler that cancels keeps the workbook open, as in Excel. A workbook of a visible Excel shows
// in a window of the desktop (ExcelBureau.cs).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlWindowState { xlMaximized = -4137, xlMinimized = -4140, xlNormal = -4143 }

    public delegate void AppEvents_WorkbookBeforeCloseEventHandler(Workbook Wb, ref bool Cancel);
    public delegate void WorkbookEvents_BeforeCloseEventHandler(ref bool Cancel);

    [ProgId("Excel.Application")]
    public class Application
    {
        readonly Workbooks workbooks;
        internal readonly System.Threading.Thread Fil = System.Threading.Thread.CurrentThread;   // where its windows run
        public Application() { workbooks = new Workbooks(this); }

        public bool Visible { get { return visible; } set { visible = value; Bureau.Montrer(this); } }
        bool visible;
        public XlWindowState WindowState { get; set; } = XlWindowState.xlNormal;
        public Workbooks Workbooks { get { return workbooks; } }
        /// <summary>The active workbook (the callers name it ActiveDocument).</summary>
        public Workbook ActiveDocument { get { return workbooks.Active; } }
        public event AppEvents_WorkbookBeforeCloseEventHandler WorkbookBeforeClose;

        public void Quit()
        {
            foreach (Workbook classeur in workbooks.Liste.ToList()) classeur.Close(false);
        }

        internal void AvantFermeture(Workbook classeur, ref bool annuler)
        {
            WorkbookBeforeClose?.Invoke(classeur, ref annuler);
        }
    }

    public class Workbooks
    {
        readonly Application application;
        internal readonly List<Workbook> Liste = new List<Workbook>();
        internal Workbook Active;
        int nouveaux;
        internal Workbooks(Application application) { this.application = application; }

        public int Count { get { return Liste.Count; } }

        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null)
        {
            if (!File.Exists(Filename)) throw new COMException("'" + Filename + "' could not be found.");
            return Ajouter(new WorkbookClass(application, Filename, File.ReadAllBytes(Filename), ReadOnly != null && Convert.ToBoolean(ReadOnly)));
        }

        public Workbook Add(object Template = null)
        {
            return Ajouter(new WorkbookClass(application, "Book" + ++nouveaux, new byte[0], false));
        }

        Workbook Ajouter(Workbook classeur)
        {
            Liste.Add(classeur);
            Active = classeur;
            Bureau.Montrer(application);
            return classeur;
        }
    }

    public class Workbook
    {
        readonly Application application;
        byte[] contenu;
        List<List<string>> lignes;
        internal Workbook(Application application, string fullName, byte[] contenu, bool readOnly)
        {
            this.application = application;
            FullName = fullName;
            this.contenu = contenu;
            ReadOnly = readOnly;
            Saved = true;
        }

        public string FullName { get; private set; }
        /// <summary>The file name, after the last folder separator of either kind (the callers' paths are Windows paths).</summary>
        public string Name { get { return FullName.Substring(FullName.LastIndexOfAny(new[] { '\\', '/' }) + 1); } }
        public bool ReadOnly { get; }
        public bool Saved { get; set; }
        public Application Parent { get { return application; } }
        public Worksheet ActiveSheet { get { return new Worksheet(this); } }
        public event WorkbookEvents_BeforeCloseEventHandler BeforeClose;

        public void Activate() { application.Workbooks.Active = this; }

        public void Save()
        {
            if (ReadOnly) throw new COMException("'" + Name + "' is read-only. To save a copy, use Save As.");
            SaveAs(FullName);
        }

        public void SaveAs(object Filename)
        {
            string chemin = Filename.ToString();
            if (lignes != null)
                contenu = Encoding.GetEncoding(1252).GetBytes(string.Join("\r\n", lignes.Select(l => string.Join("\t", l))));
            File.WriteAllBytes(chemin, contenu);
            FullName = chemin;
            Saved = true;
        }

        /// <summary>Closes the workbook unless a BeforeClose handler cancels; SaveChanges true saves it first.</summary>
        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null) { Fermer(SaveChanges, Filename, false); }

        /// <summary>Close; closed by the person in its window (parLaPersonne), a changed workbook asks
        /// whether to save it (Yes, No, Cancel), as Excel asks.</summary>
        internal void Fermer(object SaveChanges, object Filename, bool parLaPersonne)
        {
            bool annuler = false;
            BeforeClose?.Invoke(ref annuler);
            application.AvantFermeture(this, ref annuler);
            if (annuler) return;
            if (parLaPersonne && !Saved && !ReadOnly)
            {
                var reponse = System.Windows.Forms.MessageBox.Show("Do you want to save the changes you made to '" + Name + "'?", "Microsoft Excel", System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.Warning);
                if (reponse == System.Windows.Forms.DialogResult.Cancel) return;
                if (reponse == System.Windows.Forms.DialogResult.Yes) Save();
            }
            else if (SaveChanges != null && Convert.ToBoolean(SaveChanges))
            {
                if (Filename != null) SaveAs(Filename); else Save();
            }
            application.Workbooks.Liste.Remove(this);
            if (application.Workbooks.Active == this) application.Workbooks.Active = application.Workbooks.Liste.LastOrDefault();
            Bureau.Montrer(application);
        }

        /// <summary>The cells, read from the file's text when first used.</summary>
        internal List<List<string>> Lignes
        {
            get
            {
                if (lignes == null) lignes = Lire(Encoding.GetEncoding(1252).GetString(contenu));
                return lignes;
            }
        }

        static List<List<string>> Lire(string texte) { return texte.Split(new[] { "\r\n", "\n" }, StringSplitOptions.None).Select(l => l.Split('\t').ToList()).ToList(); }

        /// <summary>The sheet as its window shows it: a row a line, its cells separated by tabs.</summary>
        internal string Texte
        {
            get { return lignes == null ? Encoding.GetEncoding(1252).GetString(contenu) : string.Join("\r\n", lignes.Select(l => string.Join("\t", l))); }
            set { lignes = Lire(value); Saved = false; }
        }
    }

    /// <summary>Every workbook object is of this class, as Excel's are.</summary>
    public class WorkbookClass : Workbook
    {
        internal WorkbookClass(Application application, string fullName, byte[] contenu, bool readOnly) : base(application, fullName, contenu, readOnly) { }
    }

    public class Window { }

    public class Worksheet
    {
        readonly Workbook classeur;
        internal Worksheet(Workbook classeur) { this.classeur = classeur; }
        public Range Cells { get { return new Range(classeur, 1, 1); } }
    }

    public class Range
    {
        readonly Workbook classeur;
        readonly int ligne, colonne;
        internal Range(Workbook classeur, int ligne, int colonne) { this.classeur = classeur; this.ligne = ligne; this.colonne = colonne; }

        /// <summary>The cell at RowIndex, ColumnIndex from this one (1, 1 being this cell).</summary>
        public Range this[object RowIndex, object ColumnIndex]
        {
            get { return new Range(classeur, ligne + Convert.ToInt32(RowIndex) - 1, colonne + Convert.ToInt32(ColumnIndex) - 1); }
        }

        public object Value
        {
            get
            {
                var lignes = classeur.Lignes;
                return ligne <= lignes.Count && colonne <= lignes[ligne - 1].Count && lignes[ligne - 1][colonne - 1] != "" ? lignes[ligne - 1][colonne - 1] : null;
            }
            set
            {
                var lignes = classeur.Lignes;
                while (lignes.Count < ligne) lignes.Add(new List<string>());
                while (lignes[ligne - 1].Count < colonne) lignes[ligne - 1].Add("");
                lignes[ligne - 1][colonne - 1] = Convert.ToString(value) ?? "";
                classeur.Saved = false;
            }
        }
    }
}
