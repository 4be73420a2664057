// Stand-in for Word's interop types (Microsoft.Office.Interop.Word), with only the members the
// programs call. There is no Word: a document is the text of the file it is opened from, kept in
// memory with its formatting, and written back to that file by Save/SaveAs:
// - RTF (the run tree's .doc files are RTF) or plain text (cp1252); SaveAs picks the format, a
//   document keeps the one it was opened or last saved with. WordContenu.cs reads and writes it.
// - The text is Word's own characters: \r ends a paragraph, \a a table cell or row, \v is a line
//   break, \f a page or section break, a field is \u0013 code \u0014 result \u0015 (RTF \field), a
//   picture or object is \u0001 and a footnote \u0002 (their RTF kept whole). Hidden text (RTF \v)
//   is flagged per character; a visible rendering leaves it and field codes out.
// - Document variables are RTF {\*\docvar {name}{value}}, custom properties RTF \userprops.
// - Bookmarks are named ranges over the text (RTF \bkmkstart/\bkmkend); they, live Range objects and
//   each window's Selection move with the edits.
// - The product's clause markers are what its drafting code writes into the RTF it pastes: a clause
//   starts with an ADDIN field whose code is "ADDIN MENU-n-\PATH\NAME \* MERGEFORMAT", followed by
//   its hidden tag "{PATH:NAME}", and runs to the next ADDIN field ("MENU-n-." marks a menu with no
//   clause). The add-in macros (lib/Authentic, Authentic.Word) find clauses by these fields.
// - Application.Run(name, args) calls the public method of that name in a Visual Basic module of
//   namespace Authentic.Word of the "Authentic" assembly, found by reflection (the add-in template
//   of the product); a first parameter of type Application receives the calling Application.
// - Copy/Paste go through the Windows Forms clipboard as RTF and text. PrintOut and the print dialog
//   write a PDF of the visible text into $RUN_FOLDER/imprimante; ExportAsFixedFormat writes that PDF
//   (Helvetica, one line of text a line of the PDF, 60 lines a page) where it is asked.
// - Dialogs answer as their default button does (OK).
// - A visible document of a visible Word is a window of the desktop under its title, where a person
//   reads, types, saves and closes it (WordBureau.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>
    /// Each document is kept as an in-memory Contenu of characters and their formats, and only
    /// Document.Remplacer changes it. Remplacer saves a copy for Undo, bumps Version, and shifts
    /// every live Range (held through weak references) and every window's Selection past the edit.
    /// Range and Selection share their editing code through IPlage and Edition. Find turns Word's
    /// search text into a .NET regex over the whole text. Open and Add create a document with its
    /// first window, and Close, Window.Close and Quit all end in Fermer and Application.Retirer,
    /// which choose the next active window and update the desktop through Bureau.
    /// </summary>
    public enum WdExportFormat { wdExportFormatPDF = 17, wdExportFormatXPS = 18 }
    public enum WdWindowState { wdWindowStateNormal = 0, wdWindowStateMaximize = 1, wdWindowStateMinimize = 2 }
    public enum WdOpenFormat { wdOpenFormatAuto = 0, wdOpenFormatDocument = 1, wdOpenFormatTemplate = 2, wdOpenFormatRTF = 3, wdOpenFormatText = 4, wdOpenFormatUnicodeText = 5 }
    public enum WdSaveFormat { wdFormatDocument = 0, wdFormatTemplate = 1, wdFormatText = 2, wdFormatTextLineBreaks = 3, wdFormatDOSText = 4, wdFormatDOSTextLineBreaks = 5, wdFormatRTF = 6, wdFormatUnicodeText = 7, wdFormatFilteredHTML = 10, wdFormatXMLDocument = 12, wdFormatDocumentDefault = 16, wdFormatPDF = 17 }
    public enum WdSaveOptions { wdDoNotSaveChanges = 0, wdSaveChanges = -1, wdPromptToSaveChanges = -2 }
    public enum WdUnits { wdCharacter = 1, wdWord = 2, wdSentence = 3, wdParagraph = 4, wdLine = 5, wdStory = 6, wdScreen = 7, wdSection = 8, wdColumn = 9, wdRow = 10, wdWindow = 11, wdCell = 12 }
    public enum WdMovementType { wdMove = 0, wdExtend = 1 }
    public enum WdFindWrap { wdFindStop = 0, wdFindContinue = 1, wdFindAsk = 2 }
    public enum WdReplace { wdReplaceNone = 0, wdReplaceOne = 1, wdReplaceAll = 2 }
    public enum WdCollapseDirection { wdCollapseEnd = 0, wdCollapseStart = 1 }
    public enum WdViewType { wdNormalView = 1, wdOutlineView = 2, wdPrintView = 3, wdPrintPreview = 4, wdMasterView = 5, wdWebView = 6, wdReadingView = 7 }
    public enum WdSeekView { wdSeekMainDocument = 0, wdSeekPrimaryHeader = 1, wdSeekFirstPageHeader = 2, wdSeekEvenPagesHeader = 3, wdSeekPrimaryFooter = 4, wdSeekFirstPageFooter = 5, wdSeekEvenPagesFooter = 6, wdSeekFootnotes = 7, wdSeekEndnotes = 8, wdSeekCurrentPageHeader = 9, wdSeekCurrentPageFooter = 10 }
    public enum WdSpecialPane { wdPaneNone = 0, wdPanePrimaryHeader = 1, wdPaneFirstPageHeader = 2, wdPaneEvenPagesHeader = 3, wdPanePrimaryFooter = 4, wdPaneFirstPageFooter = 5, wdPaneEvenPagesFooter = 6, wdPaneFootnotes = 7, wdPaneEndnotes = 8 }
    public enum WdPageNumberStyle { wdPageNumberStyleArabic = 0, wdPageNumberStyleUppercaseRoman = 1, wdPageNumberStyleLowercaseRoman = 2, wdPageNumberStyleUppercaseLetter = 3, wdPageNumberStyleLowercaseLetter = 4, wdPageNumberStyleNumberInDash = 57 }
    public enum WdSeparatorType { wdSeparatorHyphen = 0, wdSeparatorPeriod = 1, wdSeparatorColon = 2, wdSeparatorEmDash = 3, wdSeparatorEnDash = 4 }
    public enum WdProtectionType { wdNoProtection = -1, wdAllowOnlyRevisions = 0, wdAllowOnlyComments = 1, wdAllowOnlyFormFields = 2, wdAllowOnlyReading = 3 }
    public enum WdDocumentType { wdTypeDocument = 0, wdTypeTemplate = 1, wdTypeFrameset = 2 }
    public enum WdInlineShapeType { wdInlineShapeEmbeddedOLEObject = 1, wdInlineShapeLinkedOLEObject = 2, wdInlineShapePicture = 3, wdInlineShapeLinkedPicture = 4 }
    public enum WdColor { wdColorAutomatic = -16777216, wdColorBlack = 0, wdColorBlue = 16711680, wdColorRed = 255, wdColorGreen = 32768, wdColorWhite = 16777215 }
    public enum WdWordDialog { wdDialogDocumentStatistics = 78, wdDialogFileOpen = 80, wdDialogFilePrint = 88 }
    public enum WdParagraphAlignment { wdAlignParagraphLeft = 0, wdAlignParagraphCenter = 1, wdAlignParagraphRight = 2, wdAlignParagraphJustify = 3 }

    public delegate void ApplicationEvents4_DocumentBeforeCloseEventHandler(Document Doc, ref bool Cancel);

    /// <summary>Word's _Application; a class here so that the Application property (the application
    /// itself) can be inherited by Application.</summary>
    public abstract class _Application
    {
        public Application Application { get { return (Application)this; } }
        public abstract void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null);
    }

    [ProgId("Word.Application")]
    public class Application : _Application
    {
        readonly Documents documents;
        internal readonly List<Window> ListeFenetres = new List<Window>();
        internal Window Active;
        internal int Numero;   // for the names of new documents: Document1, Document2, ...
        internal readonly System.Threading.Thread Fil = System.Threading.Thread.CurrentThread;   // where its windows run

        public Application() { documents = new Documents(this); Options = new Options(); Dialogs = new Dialogs(this); }

        public event ApplicationEvents4_DocumentBeforeCloseEventHandler DocumentBeforeClose;

        internal bool AvantFermeture(Document doc)
        {
            bool annuler = false;
            var h = DocumentBeforeClose;
            if (h != null) h(doc, ref annuler);
            return !annuler;
        }

        public bool Visible { get { return visible; } set { visible = value; Bureau.Montrer(this); } }
        bool visible;
        public bool ScreenUpdating { get; set; } = true;
        /// <summary>
        /// Version is always "16.0" here, whatever Office is installed, whereas Word reports the
        /// version actually running.
        /// </summary>
        public string Version { get { return "16.0"; } }
        public object DefaultSaveFormat { get; set; } = "";
        public WdWindowState WindowState { get; set; }
        public int Left { get; set; }
        public int Top { get; set; }
        public int Width { get; set; } = 800;
        public int Height { get; set; } = 600;
        public Options Options { get; }
        public Dialogs Dialogs { get; }
        public Documents Documents { get { return documents; } }
        public WordWindows Windows { get { return new WordWindows(ListeFenetres); } }

        public Window ActiveWindow
        {
            get
            {
                if (Active == null) throw new COMException("This command is not available because no document is open.", unchecked((int)0x800A1098));
                return Active;
            }
        }

        public Document ActiveDocument { get { return ActiveWindow.Document; } }
        public Selection Selection { get { return ActiveWindow.Selection; } }

        /// <summary>
        /// Activate and ScreenRefresh do nothing here, whereas Word brings its window to the front
        /// and redraws the screen.
        /// </summary>
        public void Activate() { }
        public void ScreenRefresh() { }
        public void Move(int Left, int Top) { this.Left = Left; this.Top = Top; Bureau.Montrer(this, true); }
        public void Resize(int Width, int Height) { this.Width = Width; this.Height = Height; Bureau.Montrer(this, true); }
        public float CentimetersToPoints(float Centimeters) { return Centimeters * 72f / 2.54f; }

        public override void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            foreach (var d in documents.Liste.ToList()) d.Close(SaveChanges);
        }

        /// <summary>Runs the add-in macro of that name with the arguments given (see the top of the file).</summary>
        public object Run(string MacroName, [Optional] object varg1, [Optional] object varg2, [Optional] object varg3, [Optional] object varg4, [Optional] object varg5,
            [Optional] object varg6, [Optional] object varg7, [Optional] object varg8, [Optional] object varg9, [Optional] object varg10,
            [Optional] object varg11, [Optional] object varg12, [Optional] object varg13, [Optional] object varg14, [Optional] object varg15,
            [Optional] object varg16, [Optional] object varg17, [Optional] object varg18, [Optional] object varg19, [Optional] object varg20,
            [Optional] object varg21, [Optional] object varg22, [Optional] object varg23, [Optional] object varg24, [Optional] object varg25,
            [Optional] object varg26, [Optional] object varg27, [Optional] object varg28, [Optional] object varg29, [Optional] object varg30)
        {
            var args = new List<object> { varg1, varg2, varg3, varg4, varg5, varg6, varg7, varg8, varg9, varg10, varg11, varg12, varg13, varg14, varg15,
                varg16, varg17, varg18, varg19, varg20, varg21, varg22, varg23, varg24, varg25, varg26, varg27, varg28, varg29, varg30 };
            while (args.Count > 0 && args[args.Count - 1] is Missing) args.RemoveAt(args.Count - 1);
            return Macros.Executer(this, MacroName, args);
        }

        internal void Activer(Window w) { Active = w; }

        internal void Retirer(Document d)
        {
            ListeFenetres.RemoveAll(w => w.Document == d);
            documents.Liste.Remove(d);
            if (Active != null && Active.Document == d) Active = ListeFenetres.LastOrDefault();
            Bureau.Montrer(this);
        }
    }

    /// <summary>Finds the add-in's macros: public methods of the Visual Basic modules of namespace
    /// Authentic.Word in the assembly "Authentic".</summary>
    internal static class Macros
    {
        internal static object Executer(Application app, string nom, List<object> args)
        {
            string court = nom.Substring(nom.LastIndexOf('.') + 1);
            MethodInfo macro = null;
            try
            {
                macro = Assembly.Load("Authentic").GetExportedTypes()
                    .Where(t => t.Namespace == "Authentic.Word" && t.GetCustomAttributes(false).Any(a => a.GetType().Name == "StandardModuleAttribute"))
                    .Select(t => t.GetMethod(court, BindingFlags.Public | BindingFlags.Static | BindingFlags.IgnoreCase))
                    .FirstOrDefault(m => m != null);
            }
            catch (FileNotFoundException) { }
            if (macro == null)
                throw new COMException("Unable to run the specified macro (" + nom + ")", unchecked((int)0x80020009));
            var parametres = macro.GetParameters();
            if (parametres.Length > 0 && parametres[0].ParameterType == typeof(Application)) args.Insert(0, app);
            if (args.Count > parametres.Length)
                throw new COMException("Unable to run the specified macro (" + nom + "): wrong number of arguments", unchecked((int)0x80020009));
            var valeurs = new object[parametres.Length];
            for (int i = 0; i < parametres.Length; i++)
            {
                var type = parametres[i].ParameterType.IsByRef ? parametres[i].ParameterType.GetElementType() : parametres[i].ParameterType;
                object v = i < args.Count ? args[i] : Missing.Value;
                if (v is Missing) v = parametres[i].IsOptional ? parametres[i].DefaultValue : (type.IsValueType ? Activator.CreateInstance(type) : null);
                else if (v != null && !type.IsInstanceOfType(v) && v is IConvertible) v = Convert.ChangeType(v, type.IsEnum ? Enum.GetUnderlyingType(type) : type);
                valeurs[i] = v;
            }
            try { return macro.Invoke(null, valeurs); }
            catch (TargetInvocationException e) { throw new COMException(e.InnerException.Message, e.InnerException); }
        }
    }

    /// <summary>
    /// These options are only stored here and nothing in this file reads them; in Word they change
    /// how saving, smart tags and printing behave.
    /// </summary>
    public class Options
    {
        public bool BackgroundSave { get; set; } = true;
        public bool LabelSmartTags { get; set; }
        public bool StoreRSIDOnSave { get; set; } = true;
        public bool UpdateFieldsAtPrint { get; set; }
        public bool UpdateLinksAtPrint { get; set; }
    }

    public class Dialogs
    {
        readonly Application app;
        internal Dialogs(Application app) { this.app = app; }
        public Dialog this[WdWordDialog Index] { get { return new Dialog(app, Index); } }
    }

    /// <summary>A built-in dialog: its default button is OK (-1), with the default settings.</summary>
    public class Dialog
    {
        readonly Application app;
        internal Dialog(Application app, WdWordDialog type) { this.app = app; Type = type; }
        public WdWordDialog Type { get; }
        public object range { get; set; } = 0;
        public object pages { get; set; } = "";
        public object numCopies { get; set; } = 1;
        public int Display(object TimeOut = null) { return -1; }
        public int Show(object TimeOut = null) { int r = Display(); Execute(); return r; }
        public void Execute()
        {
            // Only the print dialog does anything on Execute here; the file-open and
            // document-statistics dialogs carry out no action, unlike Word.
            if (Type == WdWordDialog.wdDialogFilePrint) app.ActiveDocument.PrintOut(Range: range, Copies: numCopies, Pages: pages);
        }
    }

    public class Template { }

    public class Documents : IEnumerable
    {
        readonly Application app;
        internal readonly List<Document> Liste = new List<Document>();
        internal Documents(Application app) { this.app = app; }

        public int Count { get { return Liste.Count; } }
        public Document this[object Index]
        {
            get
            {
                var d = Index is string ? Liste.FirstOrDefault(x => string.Equals(x.Name, (string)Index, StringComparison.OrdinalIgnoreCase) || string.Equals(x.FullName, (string)Index, StringComparison.OrdinalIgnoreCase))
                                        : Liste.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                if (d == null) throw new COMException("The requested member of the collection does not exist.", unchecked((int)0x800A16DA));
                return d;
            }
        }
        public IEnumerator GetEnumerator() { return Liste.ToList().GetEnumerator(); }

        public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null,
            object PasswordDocument = null, object PasswordTemplate = null, object Revert = null, object WritePasswordDocument = null,
            object WritePasswordTemplate = null, object Format = null, object Encoding = null, object Visible = null,
            object OpenAndRepair = null, object DocumentDirection = null, object NoEncodingDialog = null, object XMLTransform = null)
        {
            string chemin = Path.GetFullPath(FileName.ToString());
            var ouvert = Liste.FirstOrDefault(d => string.Equals(d.FullName, chemin, StringComparison.OrdinalIgnoreCase));
            if (ouvert != null) return ouvert;
            if (!File.Exists(chemin)) throw new COMException("Sorry, we couldn't find your file. (" + chemin + ")", unchecked((int)0x800A13E9));
            var doc = new Document(app, chemin);
            doc.Charger(chemin, Format != null && Convert.ToInt32(Format) == (int)WdOpenFormat.wdOpenFormatText);
            // Password arguments, ConfirmConversions, Revert, Encoding and the other open options
            // are ignored here, so a document that Word would only open with its password opens as
            // plain file content. Of the Format values, only wdOpenFormatText changes anything.
            doc.ReadOnly = Vrai(ReadOnly) || new FileInfo(chemin).IsReadOnly;
            Ajouter(doc, Visible == null || Vrai(Visible));
            return doc;
        }

        public Document Add(object Template = null, object NewTemplate = null, object DocumentType = null, object Visible = null)
        {
            var doc = new Document(app, null);
            if (Template != null && Template.ToString() != "")
            {
                if (!File.Exists(Template.ToString())) throw new COMException("Sorry, we couldn't find your file. (" + Template + ")", unchecked((int)0x800A13E9));
                doc.Charger(Template.ToString(), false);
                doc.Format = WdSaveFormat.wdFormatRTF;
            }
            Ajouter(doc, Visible == null || Vrai(Visible));
            return doc;
        }

        void Ajouter(Document doc, bool visible)
        {
            Liste.Add(doc);
            var w = new Window(app, doc) { Visible = visible };
            doc.ListeFenetres.Add(w);
            app.ListeFenetres.Add(w);
            app.Activer(w);
            Bureau.Montrer(app);
        }

        internal static bool Vrai(object o) { return o != null && !(o is Missing) && Convert.ToBoolean(o); }
    }

    public class Document
    {
        readonly Application app;
        string chemin;
        internal Contenu Contenu = new Contenu();
        internal string Entete = "", Cadre = "";
        internal readonly List<KeyValuePair<string, string>> ListeVariables = new List<KeyValuePair<string, string>>();
        internal readonly DocumentProperties Proprietes = new DocumentProperties();
        internal readonly List<Window> ListeFenetres = new List<Window>();
        internal readonly List<WeakReference> Plages = new List<WeakReference>();
        readonly List<Contenu> annulations = new List<Contenu>();
        internal WdSaveFormat Format = WdSaveFormat.wdFormatRTF;
        readonly string nomNouveau;
        int impressions;
        internal int Version;   // counts the changes of the text, for the windows that show it

        internal Document(Application app, string chemin)
        {
            this.app = app;
            this.chemin = chemin;
            if (chemin == null) nomNouveau = "Document" + (++app.Numero);
            Contenu.Ajouter('\r', Word.Format.Normal);
            HeaderFooter = new HeaderFooter();
            PageSetup = new PageSetup(this);
        }

        internal void Charger(string fichier, bool texte)
        {
            string brut = File.ReadAllText(fichier, System.Text.Encoding.GetEncoding(1252));
            if (!texte && Rtf.EstRtf(brut))
            {
                var rtf = Rtf.Lire(brut);
                Contenu = rtf.Contenu;
                Entete = rtf.Entete;
                Cadre = rtf.Cadre;
                ListeVariables.AddRange(rtf.Variables);
                foreach (var p in rtf.Proprietes) Proprietes.Add(p.Key, false, 4, p.Value);
                Format = WdSaveFormat.wdFormatRTF;
            }
            else
            {
                Contenu = Texte(brut);
                Format = WdSaveFormat.wdFormatText;
            }
            if (Contenu.Longueur == 0 || Contenu.Texte[Contenu.Longueur - 1] != '\r')
                Contenu.Ajouter('\r', Contenu.Longueur == 0 ? Word.Format.Normal : Contenu.Formats[Contenu.Longueur - 1].SansSpecial());
            Saved = true;
        }

        internal static Contenu Texte(string texte)
        {
            var c = new Contenu();
            c.Ajouter(texte.Replace("\r\n", "\r").Replace('\n', '\r'), Word.Format.Normal);
            return c;
        }

        public Application Application { get { return app; } }
        public object Parent { get { return app; } }
        public string FullName { get { return chemin ?? nomNouveau; } }
        public string Name { get { return chemin == null ? nomNouveau : System.IO.Path.GetFileName(chemin); } }
        public string Path { get { return chemin == null ? "" : System.IO.Path.GetDirectoryName(chemin); } }
        public bool Saved { get; set; }
        public bool ReadOnly { get; internal set; }
        public bool TrackRevisions { get; set; }
        public bool PrintRevisions { get; set; }
        public bool ShowRevisions { get; set; }
        public bool TrackMoves { get; set; }
        public WdProtectionType ProtectionType { get; private set; } = WdProtectionType.wdNoProtection;
        public HeaderFooter HeaderFooter { get; }
        public PageSetup PageSetup { get; }
        public object CustomDocumentProperties { get { return Proprietes; } }
        public Range Content { get { return new Range(this, 0, Contenu.Longueur); } }
        public Range Range(object Start = null, object End = null)
        {
            return new Range(this, Start == null ? 0 : Convert.ToInt32(Start), End == null ? Contenu.Longueur : Convert.ToInt32(End));
        }
        public Variables Variables { get { return new Variables(this); } }
        public Paragraphs Paragraphs { get { return new Paragraphs(this, 0, Contenu.Longueur); } }
        public Hyperlinks Hyperlinks { get { return new Hyperlinks(this); } }
        public InlineShapes InlineShapes { get { return new InlineShapes(this); } }
        public Styles Styles { get { return new Styles(this); } }
        public Bookmarks Bookmarks { get { return new Bookmarks(this); } }
        public WordWindows Windows { get { return new WordWindows(ListeFenetres); } }
        public Window ActiveWindow { get { return app.Active != null && app.Active.Document == this ? app.Active : ListeFenetres[0]; } }

        public void Activate() { app.Activer(ActiveWindow); }

        /// <summary>
        /// Protect and Unprotect ignore Password here, so Unprotect always succeeds, whereas Word
        /// refuses to unprotect with a wrong password.
        /// </summary>
        public void Protect(WdProtectionType Type, object NoReset = null, object Password = null, object UseIRM = null, object EnforceStyleLock = null) { ProtectionType = Type; }
        public void Unprotect(object Password = null) { ProtectionType = WdProtectionType.wdNoProtection; }

        /// <summary>The one place the text changes: keeps an undo step, moves ranges and selections.</summary>
        internal void Remplacer(int debut, int fin, Contenu insere)
        {
            // Only wdAllowOnlyReading blocks an edit here; under wdAllowOnlyComments,
            // wdAllowOnlyFormFields or wdAllowOnlyRevisions every edit goes through, whereas Word
            // blocks editing of the protected text.
            if (ProtectionType == WdProtectionType.wdAllowOnlyReading) throw new COMException("This method or property is not available because the document is locked for editing.", unchecked((int)0x800A11FD));
            annulations.Add(Contenu.Copie());
            if (annulations.Count > 50) annulations.RemoveAt(0);
            Contenu.Remplacer(debut, fin, insere);
            Version++;
            int delta = insere.Longueur - (fin - debut);
            Plages.RemoveAll(w => !w.IsAlive);
            foreach (var p in Plages.Select(w => w.Target).OfType<Range>().Concat<IPlage>(ListeFenetres.Select(w => w.Selection)))
            {
                int s = Contenu.Decaler(p.Start, debut, fin, delta, false), e = Contenu.Decaler(p.End, debut, fin, delta, true);
                p.Placer(s, Math.Max(s, e));
            }
            Saved = false;
        }

        /// <summary>Changes the formatting of the characters debut..fin.</summary>
        internal void Reformater(int debut, int fin, Func<Format, Format> changement)
        {
            var c = Contenu.Extraire(debut, fin);
            for (int i = 0; i < c.Formats.Count; i++) c.Formats[i] = changement(c.Formats[i]);
            c.Signets.Clear();
            var signets = Contenu.Signets.ToDictionary(s => s.Key, s => (int[])s.Value.Clone());
            Remplacer(debut, fin, c);
            foreach (var s in signets) Contenu.Signets[s.Key] = s.Value;
        }

        public bool Undo(object Times = null)
        {
            int n = Times == null ? 1 : Convert.ToInt32(Times);
            if (annulations.Count == 0) return false;
            for (int i = 0; i < n && annulations.Count > 0; i++)
            {
                Contenu = annulations[annulations.Count - 1];
                annulations.RemoveAt(annulations.Count - 1);
            }
            Version++;
            foreach (var w in ListeFenetres) w.Selection.Placer(Math.Min(w.Selection.Start, Contenu.Longueur), Math.Min(w.Selection.End, Contenu.Longueur));
            Saved = false;
            return true;
        }

        public void UndoClear() { annulations.Clear(); }

        internal string EnRtf(Contenu c)
        {
            return Rtf.Ecrire(c, Entete, Cadre, ListeVariables, Proprietes.Cast<DocumentProperty>().Select(p => new KeyValuePair<string, string>(p.Name, Convert.ToString(p.Value))));
        }

        public void Save()
        {
            // Save on a document that was never saved throws here; Word instead opens its Save As
            // dialog.
            if (chemin == null) throw new COMException("This document has never been saved: use SaveAs.", unchecked((int)0x800A1066));
            if (ReadOnly) throw new COMException("This file is read only. (" + Name + ")", unchecked((int)0x800A1772));
            Ecrire(chemin, Format);
            Saved = true;
        }

        public void SaveAs(object FileName = null, object FileFormat = null, object LockComments = null, object Password = null, object AddToRecentFiles = null,
            object WritePassword = null, object ReadOnlyRecommended = null, object EmbedTrueTypeFonts = null, object SaveNativePictureFormat = null,
            object SaveFormsData = null, object SaveAsAOCELetter = null, object Encoding = null, object InsertLineBreaks = null,
            object AllowSubstitutions = null, object LineEnding = null, object AddBiDiMarks = null)
        {
            string nom = FileName == null ? FullName : FileName.ToString();
            // With no extension the name always gets ".doc" here, even for a text or PDF format,
            // and an omitted FileFormat always means RTF. Word adds the extension of the chosen
            // format.
            if (System.IO.Path.GetExtension(nom) == "") nom += ".doc";
            var format = FileFormat == null ? WdSaveFormat.wdFormatRTF : (WdSaveFormat)Convert.ToInt32(FileFormat);
            Ecrire(System.IO.Path.GetFullPath(nom), format);
            if (format == WdSaveFormat.wdFormatPDF) return;
            chemin = System.IO.Path.GetFullPath(nom);
            Format = format;
            ReadOnly = false;
            Saved = true;
            Bureau.Montrer(app);
        }

        void Ecrire(string fichier, WdSaveFormat format)
        {
            switch (format)
            {
                case WdSaveFormat.wdFormatPDF: Pdf.Ecrire(Contenu.TexteVisible(), fichier); break;
                case WdSaveFormat.wdFormatUnicodeText: File.WriteAllText(fichier, Contenu.TexteVisible().Replace("\r", "\r\n"), System.Text.Encoding.Unicode); break;
                case WdSaveFormat.wdFormatText: case WdSaveFormat.wdFormatTextLineBreaks: case WdSaveFormat.wdFormatDOSText: case WdSaveFormat.wdFormatDOSTextLineBreaks:
                    File.WriteAllText(fichier, Contenu.TexteVisible().Replace("\r", "\r\n"), System.Text.Encoding.GetEncoding(1252)); break;
                // Every format not listed above, such as wdFormatDocument,
                // wdFormatDocumentDefault, wdFormatXMLDocument, wdFormatTemplate or
                // wdFormatFilteredHTML, is written here as RTF, whereas Word writes each in its
                // own file format. wdFormatTextLineBreaks also writes plain text here, with no
                // breaks added at line ends.
                default: File.WriteAllText(fichier, EnRtf(Contenu), System.Text.Encoding.GetEncoding(1252)); break;
            }
        }

        public void ExportAsFixedFormat(string OutputFileName, WdExportFormat ExportFormat, bool OpenAfterExport = false)
        {
            // XPS throws here although Word can export it. OpenAfterExport is ignored, so no
            // viewer opens.
            if (ExportFormat != WdExportFormat.wdExportFormatPDF) throw new COMException("Only PDF is exported here.");
            Pdf.Ecrire(Contenu.TexteVisible(), OutputFileName);
        }

        /// <summary>Prints: a PDF of the visible text a copy, in $RUN_FOLDER/imprimante (or OutputFileName).</summary>
        public void PrintOut(object Background = null, object Append = null, object Range = null, object OutputFileName = null, object From = null,
            object To = null, object Item = null, object Copies = null, object Pages = null, object PageType = null, object PrintToFile = null,
            object Collate = null, object FileName = null, object ActivePrinterMacGX = null, object ManualDuplexPrint = null,
            object PrintZoomColumn = null, object PrintZoomRow = null, object PrintZoomPaperWidth = null, object PrintZoomPaperHeight = null)
        {
            // Range, Pages, From, To and Item are ignored: each copy is a PDF of the whole visible
            // text, whereas Word prints only the part asked for. An empty Copies string counts as
            // one copy.
            int copies = Copies == null || Copies.ToString() == "" ? 1 : Convert.ToInt32(Copies);
            string dossier = System.IO.Path.Combine(Environment.GetEnvironmentVariable("RUN_FOLDER") ?? ".", "imprimante");
            Directory.CreateDirectory(dossier);
            for (int i = 0; i < copies; i++)
            {
                string sortie = OutputFileName != null && OutputFileName.ToString() != "" ? OutputFileName.ToString()
                              : System.IO.Path.Combine(dossier, System.IO.Path.GetFileNameWithoutExtension(Name) + "." + (++impressions) + ".pdf");
                Pdf.Ecrire(Contenu.TexteVisible(), sortie);
            }
        }

        internal int Pages { get { return Pdf.Pages(Contenu.TexteVisible()); } }

        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { Fermer(SaveChanges, false); }

        /// <summary>Close; closed by the person in its window (parLaPersonne), a changed document
        /// asks whether to save it (Yes, No, Cancel), as Word asks; for the program the prompt's
        /// default button saves it.</summary>
        internal void Fermer(object SaveChanges, bool parLaPersonne)
        {
            if (!app.AvantFermeture(this)) return;
            int choix = SaveChanges == null || SaveChanges is Missing ? (int)WdSaveOptions.wdPromptToSaveChanges
                      : SaveChanges is bool ? ((bool)SaveChanges ? -1 : 0) : Convert.ToInt32(SaveChanges);
            if (choix == (int)WdSaveOptions.wdPromptToSaveChanges && !Saved && chemin != null && !ReadOnly)
            {
                var reponse = parLaPersonne ? System.Windows.Forms.MessageBox.Show("Do you want to save the changes you made to " + Name + "?", "Microsoft Word", System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.Warning) : System.Windows.Forms.DialogResult.Yes;
                if (reponse == System.Windows.Forms.DialogResult.Cancel) return;
                if (reponse == System.Windows.Forms.DialogResult.Yes) Save();
            }
            else if (choix == (int)WdSaveOptions.wdSaveChanges) Save();
            app.Retirer(this);
        }
    }

    /// <summary>Word's Windows collection, under another name so that "Windows.Forms" still reaches
    /// System.Windows.Forms in files that import this namespace.</summary>
    public class WordWindows : IEnumerable
    {
        readonly List<Window> liste;
        internal WordWindows(List<Window> liste) { this.liste = liste; }
        public int Count { get { return liste.Count; } }
        public Window this[object Index] { get { return liste[Convert.ToInt32(Index) - 1]; } }
        public IEnumerator GetEnumerator() { return liste.ToList().GetEnumerator(); }
    }

    public class Window
    {
        readonly Application app;
        readonly Document doc;
        internal Window(Application app, Document doc)
        {
            this.app = app;
            this.doc = doc;
            Selection = new Selection(this);
            View = new View();
            ActivePane = new Pane(this);
        }
        public Application Application { get { return app; } }
        public Document Document { get { return doc; } }
        public Selection Selection { get; }
        public View View { get; }
        public Pane ActivePane { get; }
        public Panes Panes { get { return new Panes(ActivePane); } }
        public bool Visible { get { return visible; } set { visible = value; Bureau.Montrer(app); } }
        bool visible = true;
        public WdWindowState WindowState { get; set; }
        public string Caption { get { return doc.Name; } }
        /// <summary>The handle of its window on the desktop (WordBureau.cs), 0 when it shows none.</summary>
        public int Hwnd { get { return Bureau.Handle(this); } }
        public void Activate() { app.Activer(this); }
        /// <summary>
        /// ScrollIntoView does nothing here.
        /// </summary>
        public void ScrollIntoView(object obj, object Start = null) { }
        public Window NewWindow()
        {
            var w = new Window(app, doc);
            w.Selection.Placer(Selection.Start, Selection.End);
            doc.ListeFenetres.Add(w);
            app.ListeFenetres.Add(w);
            Bureau.Montrer(app);
            return w;
        }
        public void Close(object SaveChanges = null, object RouteDocument = null)
        {
            if (doc.ListeFenetres.Count == 1) { doc.Close(SaveChanges); return; }
            doc.ListeFenetres.Remove(this);
            app.ListeFenetres.Remove(this);
            if (app.Active == this) app.Activer(doc.ListeFenetres[0]);
            Bureau.Montrer(app);
        }
    }

    public class Panes
    {
        readonly Pane pane;
        internal Panes(Pane pane) { this.pane = pane; }
        /// <summary>
        /// There is always exactly one pane here; setting View.SplitSpecial only stores the value
        /// and never adds a second pane as Word does.
        /// </summary>
        public int Count { get { return 1; } }
        public Pane this[int Index]
        {
            get
            {
                if (Index != 1) throw new COMException("The requested member of the collection does not exist.", unchecked((int)0x800A16DA));
                return pane;
            }
        }
    }

    public class Pane
    {
        readonly Window window;
        internal Pane(Window window) { this.window = window; }
        public View View { get { return window.View; } }
        public Selection Selection { get { return window.Selection; } }
        /// <summary>
        /// Pane.Close does nothing here, whereas Word closes the pane.
        /// </summary>
        public void Close() { }
    }

    public class View
    {
        /// <summary>
        /// These view settings are only stored; nothing in this file reads them, so Range.Text and
        /// the saved files ignore ShowHiddenText and ShowFieldCodes, unlike Word.
        /// </summary>
        public WdViewType Type { get; set; } = WdViewType.wdPrintView;
        public bool ShowHiddenText { get; set; }
        public bool ShowFieldCodes { get; set; }
        public bool ShowAll { get; set; }
        public bool DisplaySmartTags { get; set; } = true;
        public WdSeekView SeekView { get; set; }
        public WdSpecialPane SplitSpecial { get; set; }
    }

    public class HeaderFooter
    {
        /// <summary>
        /// Page numbering is only stored here and is never written to the RTF that Save produces,
        /// unlike Word.
        /// </summary>
        public PageNumbers PageNumbers { get; } = new PageNumbers();
    }

    public class PageNumbers
    {
        public WdPageNumberStyle NumberStyle { get; set; }
        public int HeadingLevelForChapter { get; set; }
        public bool IncludeChapterNumber { get; set; }
        public WdSeparatorType ChapterPageSeparator { get; set; }
        public bool RestartNumberingAtSection { get; set; }
        public int StartingNumber { get; set; }
    }

    /// <summary>Margins in points, kept as the RTF document words \margt, \margb, \margl, \margr (twips).</summary>
    public class PageSetup
    {
        readonly Document doc;
        internal PageSetup(Document doc) { this.doc = doc; }
        float Lire(string mot, int defaut)
        {
            var m = Regex.Match(doc.Cadre, @"\\" + mot + @"(-?\d+)");
            return (m.Success ? int.Parse(m.Groups[1].Value) : defaut) / 20f;
        }
        void Ecrire(string mot, float points)
        {
            string valeur = "\\" + mot + (int)Math.Round(points * 20);
            doc.Cadre = Regex.IsMatch(doc.Cadre, @"\\" + mot + @"-?\d+") ? Regex.Replace(doc.Cadre, @"\\" + mot + @"-?\d+", valeur) : doc.Cadre + valeur;
            doc.Saved = false;
        }
        public float TopMargin { get { return Lire("margt", 1440); } set { Ecrire("margt", value); } }
        public float BottomMargin { get { return Lire("margb", 1440); } set { Ecrire("margb", value); } }
        public float LeftMargin { get { return Lire("margl", 1800); } set { Ecrire("margl", value); } }
        public float RightMargin { get { return Lire("margr", 1800); } set { Ecrire("margr", value); } }
    }

    public class Variables : IEnumerable
    {
        readonly Document doc;
        internal Variables(Document doc) { this.doc = doc; }
        public int Count { get { return doc.ListeVariables.Count; } }
        public Variable this[object Index]
        {
            get
            {
                string nom = Index is string ? (string)Index : doc.ListeVariables.ElementAtOrDefault(Convert.ToInt32(Index) - 1).Key;
                if (nom == null || !doc.ListeVariables.Any(v => string.Equals(v.Key, nom, StringComparison.OrdinalIgnoreCase)))
                    throw new COMException("Object has been deleted.", unchecked((int)0x800A16C1));
                return new Variable(doc, doc.ListeVariables.First(v => string.Equals(v.Key, nom, StringComparison.OrdinalIgnoreCase)).Key);
            }
        }
        public Variable Add(string Name, object Value = null)
        {
            if (doc.ListeVariables.Any(v => string.Equals(v.Key, Name, StringComparison.OrdinalIgnoreCase)))
                throw new COMException("This object already exists.", unchecked((int)0x800A1066));
            doc.ListeVariables.Add(new KeyValuePair<string, string>(Name, Convert.ToString(Value)));
            doc.Saved = false;
            return new Variable(doc, Name);
        }
        public IEnumerator GetEnumerator() { return doc.ListeVariables.Select(v => new Variable(doc, v.Key)).ToList().GetEnumerator(); }
    }

    public class Variable
    {
        readonly Document doc;
        internal Variable(Document doc, string name) { this.doc = doc; Name = name; }
        public string Name { get; }
        int Position
        {
            get
            {
                int i = doc.ListeVariables.FindIndex(v => v.Key == Name);
                if (i < 0) throw new COMException("Object has been deleted.", unchecked((int)0x800A16C1));
                return i;
            }
        }
        public int Index { get { return Position + 1; } }
        public string Value
        {
            get { return doc.ListeVariables[Position].Value; }
            set { doc.ListeVariables[Position] = new KeyValuePair<string, string>(Name, value); doc.Saved = false; }
        }
        public void Delete() { doc.ListeVariables.RemoveAt(Position); doc.Saved = false; }
    }

    public class Bookmarks : IEnumerable
    {
        readonly Document doc;
        internal Bookmarks(Document doc) { this.doc = doc; }
        public int Count { get { return doc.Contenu.Signets.Count; } }
        public bool Exists(string Name) { return doc.Contenu.Signets.ContainsKey(Name); }
        public Bookmark this[object Index]
        {
            get
            {
                string nom = Index is string ? (string)Index : doc.Contenu.Signets.OrderBy(s => s.Value[0]).ElementAt(Convert.ToInt32(Index) - 1).Key;
                if (!Exists(nom)) throw new COMException("The requested member of the collection does not exist.", unchecked((int)0x800A16DA));
                return new Bookmark(doc, nom);
            }
        }
        public Bookmark Add(string Name, object Range = null)
        {
            var r = Range as Range;
            int debut = r != null ? r.Start : doc.ActiveWindow.Selection.Start, fin = r != null ? r.End : doc.ActiveWindow.Selection.End;
            doc.Contenu.Signets[Name] = new[] { debut, fin };
            doc.Saved = false;
            return new Bookmark(doc, Name);
        }
        public IEnumerator GetEnumerator() { return doc.Contenu.Signets.OrderBy(s => s.Value[0]).Select(s => new Bookmark(doc, s.Key)).ToList().GetEnumerator(); }
    }

    public class Bookmark
    {
        readonly Document doc;
        internal Bookmark(Document doc, string name) { this.doc = doc; Name = name; }
        public string Name { get; }
        public Range Range { get { var s = doc.Contenu.Signets[Name]; return new Range(doc, s[0], s[1]); } }
        public void Delete() { doc.Contenu.Signets.Remove(Name); doc.Saved = false; }
    }

    /// <summary>The document's fields, found in its text (\u0013 code \u0014 result \u0015).</summary>
    internal static class Champs
    {
        internal static IEnumerable<int[]> Tous(Contenu c)   // {begin, separator or -1, end}
        {
            var liste = new List<int[]>();
            var pile = new Stack<int[]>();
            for (int i = 0; i < c.Longueur; i++)
            {
                char ch = c.Texte[i];
                if (ch == '\u0013') pile.Push(new[] { i, -1, -1 });
                else if (ch == '\u0014' && pile.Count > 0) pile.Peek()[1] = i;
                else if (ch == '\u0015' && pile.Count > 0) { var f = pile.Pop(); f[2] = i; liste.Add(f); }
            }
            return liste.OrderBy(f => f[0]);
        }

        internal static string Code(Contenu c, int[] f)
        {
            int fin = f[1] >= 0 ? f[1] : f[2];
            return c.Texte.ToString(f[0] + 1, fin - f[0] - 1);
        }
    }

    public class Hyperlinks : IEnumerable
    {
        readonly Document doc;
        internal Hyperlinks(Document doc) { this.doc = doc; }
        List<Hyperlink> Liste()
        {
            return Champs.Tous(doc.Contenu).Where(f => Champs.Code(doc.Contenu, f).Trim().StartsWith("HYPERLINK", StringComparison.OrdinalIgnoreCase))
                .Select(f => new Hyperlink(doc, f[0])).ToList();
        }
        public int Count { get { return Liste().Count; } }
        public Hyperlink this[object Index] { get { return Liste()[Convert.ToInt32(Index) - 1]; } }
        public IEnumerator GetEnumerator() { return Liste().GetEnumerator(); }
    }

    /// <summary>A HYPERLINK field: HYPERLINK "address" [\l "sub-address"], its result the text shown.</summary>
    public class Hyperlink
    {
        readonly Document doc;
        readonly Range debut;   // follows the field's start through edits
        internal Hyperlink(Document doc, int position) { this.doc = doc; debut = new Range(doc, position, position); }
        int[] Champ { get { return Champs.Tous(doc.Contenu).First(f => f[0] == debut.Start); } }
        string Code { get { return Champs.Code(doc.Contenu, Champ); } }
        public string Address
        {
            get { var m = Regex.Match(Code, @"HYPERLINK\s+""([^""]*)""", RegexOptions.IgnoreCase); return m.Success ? m.Groups[1].Value : ""; }
        }
        public string SubAddress
        {
            get { var m = Regex.Match(Code, @"\\l\s+""([^""]*)"""); return m.Success ? m.Groups[1].Value : ""; }
        }
        public Range Range
        {
            get { var f = Champ; return f[1] < 0 ? new Range(doc, f[2], f[2]) : new Range(doc, f[1] + 1, f[2]); }
        }
        public string TextToDisplay
        {
            get { return Range.Text; }
            set
            {
                var f = Champ;
                if (f[1] < 0)
                {
                    var sep = new Contenu();
                    sep.Ajouter('\u0014', doc.Contenu.Formats[f[2]]);
                    doc.Remplacer(f[2], f[2], sep);
                }
                Range.Text = value;
            }
        }
        public void Delete()
        {
            var f = Champ;
            string texte = f[1] < 0 ? "" : doc.Contenu.Texte.ToString(f[1] + 1, f[2] - f[1] - 1);
            var c = new Contenu();
            c.Ajouter(texte, doc.Contenu.Formats[f[0]]);
            doc.Remplacer(f[0], f[2] + 1, c);
        }
    }

    public class InlineShapes : IEnumerable
    {
        readonly Document doc;
        internal InlineShapes(Document doc) { this.doc = doc; }
        List<InlineShape> Liste()
        {
            var l = new List<InlineShape>();
            for (int i = 0; i < doc.Contenu.Longueur; i++)
                if (doc.Contenu.Texte[i] == '\u0001') l.Add(new InlineShape(doc, i));
            return l;
        }
        public int Count { get { return Liste().Count; } }
        public InlineShape this[object Index] { get { return Liste()[Convert.ToInt32(Index) - 1]; } }
        public IEnumerator GetEnumerator() { return Liste().GetEnumerator(); }
    }

    public class InlineShape
    {
        readonly Document doc;
        readonly Range plage;
        internal InlineShape(Document doc, int position) { this.doc = doc; plage = new Range(doc, position, position + 1); }
        public Range Range { get { return plage; } }
        public WdInlineShapeType Type
        {
            get
            {
                string brut = doc.Contenu.ObjetA(plage.Start);
                return brut.Contains("\\object") ? WdInlineShapeType.wdInlineShapeEmbeddedOLEObject : WdInlineShapeType.wdInlineShapePicture;
            }
        }
        public void Delete() { doc.Remplacer(plage.Start, plage.End, new Contenu()); }
    }

    public class Paragraphs : IEnumerable
    {
        readonly Document doc;
        readonly int debut, fin;
        internal Paragraphs(Document doc, int debut, int fin) { this.doc = doc; this.debut = debut; this.fin = fin; }
        List<Paragraph> Liste()
        {
            var l = new List<Paragraph>();
            var t = doc.Contenu.Texte;
            int d = debut;
            while (d > 0 && "\r\a\f".IndexOf(t[d - 1]) < 0) d--;
            for (int i = d; i < doc.Contenu.Longueur; i++)
                if ("\r\a\f".IndexOf(t[i]) >= 0 || i == doc.Contenu.Longueur - 1)
                {
                    l.Add(new Paragraph(doc, d, i + 1));
                    d = i + 1;
                    if (d >= fin) break;
                }
            return l;
        }
        public int Count { get { return Liste().Count; } }
        public Paragraph this[int Index] { get { return Liste()[Index - 1]; } }
        public Paragraph First { get { return Liste().First(); } }
        public Paragraph Last { get { return Liste().Last(); } }
        public IEnumerator GetEnumerator() { return Liste().GetEnumerator(); }
    }

    public class Paragraph
    {
        readonly Document doc;
        internal Paragraph(Document doc, int debut, int fin) { this.doc = doc; Range = new Range(doc, debut, fin); }
        public Range Range { get; }
        /// <summary>The paragraph's style (RTF \sN of its mark, named by the style sheet); set by name.</summary>
        public object Style
        {
            get { return Range.ParagraphFormat.Style; }
            set { Range.ParagraphFormat.Style = value; }
        }
    }

    public class Styles : IEnumerable
    {
        readonly Document doc;
        internal Styles(Document doc) { this.doc = doc; }
        /// <summary>
        /// Only the styles named in the document's RTF header are listed, with no built-in styles
        /// added as Word has them. Looking up a name that is not there throws.
        /// </summary>
        List<Style> Liste() { return Rtf.Styles(doc.Entete).OrderBy(s => s.Key).Select(s => new Style(s.Key, s.Value)).ToList(); }
        public int Count { get { return Liste().Count; } }
        public Style this[object Index]
        {
            get
            {
                var s = Index is string ? Liste().FirstOrDefault(x => string.Equals(x.NameLocal, (string)Index, StringComparison.OrdinalIgnoreCase)) : Liste().ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                if (s == null) throw new COMException("The requested member of the collection does not exist.", unchecked((int)0x800A16DA));
                return s;
            }
        }
        public IEnumerator GetEnumerator() { return Liste().GetEnumerator(); }
    }

    public class Style
    {
        internal readonly int Numero;
        internal Style(int numero, string nom) { Numero = numero; NameLocal = nom; }
        public string NameLocal { get; }
        public override string ToString() { return NameLocal; }
    }

    /// <summary>What Range and Selection share: a stretch of one document.</summary>
    internal interface IPlage
    {
        Document Document { get; }
        int Start { get; set; }
        int End { get; set; }
        void Placer(int debut, int fin);
    }

    /// <summary>The editing both Range and Selection do on their stretch.</summary>
    internal static class Edition
    {
        internal static string Texte(IPlage p) { return p.Document.Contenu.Texte.ToString(p.Start, p.End - p.Start); }

        internal static Format FormatA(Document d, int position)
        {
            var f = d.Contenu.Formats;
            return (position < f.Count ? f[position] : f.Count > 0 ? f[f.Count - 1] : Format.Normal).SansSpecial();
        }

        internal static void Inserer(IPlage p, Contenu c)
        {
            int debut = p.Start;
            p.Document.Remplacer(p.Start, p.End, c);
            p.Placer(debut, debut + c.Longueur);
        }

        internal static void DefinirTexte(IPlage p, string texte)
        {
            var c = new Contenu();
            c.Ajouter(texte ?? "", FormatA(p.Document, p.Start));
            Inserer(p, c);
        }

        /// <summary>
        /// The unit is ignored here, so Count always counts characters, whereas Word deletes words,
        /// paragraphs and so on according to Unit.
        /// </summary>
        internal static void Supprimer(IPlage p, object unite, object nombre, bool avant)
        {
            int n = nombre == null ? 1 : Convert.ToInt32(nombre);
            if (p.End == p.Start)
            {
                if (avant) p.Start = Math.Max(0, p.Start - n);
                else p.End = Math.Min(p.Document.Contenu.Longueur, p.End + n);
            }
            p.Document.Remplacer(p.Start, p.End, new Contenu());
            p.Placer(p.Start, p.Start);
        }

        internal static Contenu LireFichier(string fichier)
        {
            if (!File.Exists(fichier)) throw new COMException("Sorry, we couldn't find your file. (" + fichier + ")", unchecked((int)0x800A13E9));
            string brut = File.ReadAllText(fichier, Encoding.GetEncoding(1252));
            if (!Rtf.EstRtf(brut)) return Document.Texte(brut);
            var rtf = Rtf.Lire(brut);
            rtf.OterReferencesTables();
            return rtf.Contenu;
        }

        internal static void Copier(IPlage p)
        {
            var c = p.Document.Contenu.Extraire(p.Start, p.End);
            var data = new System.Windows.Forms.DataObject();
            data.SetData(System.Windows.Forms.DataFormats.Rtf, p.Document.EnRtf(c));
            data.SetData(System.Windows.Forms.DataFormats.UnicodeText, c.TexteVisible());
            System.Windows.Forms.Clipboard.SetDataObject(data, true);
        }

        internal static void Coller(IPlage p)
        {
            var data = System.Windows.Forms.Clipboard.GetDataObject();
            if (data == null) throw new COMException("The clipboard is empty.", unchecked((int)0x800A1066));
            var rtf = data.GetData(System.Windows.Forms.DataFormats.Rtf) as string;
            Contenu c;
            if (rtf != null && Rtf.EstRtf(rtf))
            {
                var r = Rtf.Lire(rtf);
                r.OterReferencesTables();
                c = r.Contenu;
            }
            else
            {
                c = new Contenu();
                c.Ajouter(((data.GetData(System.Windows.Forms.DataFormats.UnicodeText) ?? data.GetData(System.Windows.Forms.DataFormats.Text)) as string ?? "").Replace("\r\n", "\r").Replace('\n', '\r'), FormatA(p.Document, p.Start));
            }
            Inserer(p, c);
        }
    }

    public class Range : IPlage
    {
        readonly Document doc;
        int debut, fin;
        internal Range(Document doc, int debut, int fin)
        {
            this.doc = doc;
            Placer(debut, fin);
            doc.Plages.Add(new WeakReference(this));
        }
        public void Placer(int debut, int fin)
        {
            this.debut = Math.Max(0, Math.Min(debut, doc.Contenu.Longueur));
            this.fin = Math.Max(this.debut, Math.Min(fin, doc.Contenu.Longueur));
        }
        public Document Document { get { return doc; } }
        public Application Application { get { return doc.Application; } }
        public int Start { get { return debut; } set { Placer(value, Math.Max(value, fin)); } }
        public int End { get { return fin; } set { Placer(Math.Min(debut, value), value); } }
        public string Text { get { return Edition.Texte(this); } set { Edition.DefinirTexte(this, value); } }
        public Find Find { get { return find ?? (find = new Find(this)); } }
        Find find;
        public Font Font { get { return new Font(this); } }
        public ParagraphFormat ParagraphFormat { get { return new ParagraphFormat(this); } }
        public Paragraphs Paragraphs { get { return new Paragraphs(doc, debut, fin); } }
        public void Select() { var s = doc.ActiveWindow.Selection; s.Placer(debut, fin); doc.Activate(); }
        public void Collapse(object Direction = null)
        {
            if (Direction != null && Convert.ToInt32(Direction) == (int)WdCollapseDirection.wdCollapseEnd) Placer(fin, fin); else Placer(debut, debut);
        }
        public void InsertBefore(string Text) { var c = new Contenu(); c.Ajouter(Text, Edition.FormatA(doc, debut)); int f = fin; doc.Remplacer(debut, debut, c); Placer(debut, f + c.Longueur); }
        public void InsertAfter(string Text) { var c = new Contenu(); c.Ajouter(Text, Edition.FormatA(doc, Math.Max(0, fin - 1))); int d = debut; doc.Remplacer(fin, fin, c); Placer(d, fin + c.Longueur); }
        /// <summary>
        /// Unit is ignored here, so Count always counts characters, not words or paragraphs as in
        /// Word.
        /// </summary>
        public void Delete(object Unit = null, object Count = null) { Edition.Supprimer(this, Unit, Count, false); }
        public void InsertFile(string FileName, object Range = null, object ConfirmConversions = null, object Link = null, object Attachment = null) { Edition.Inserer(this, Edition.LireFichier(FileName)); }
        public void Copy() { Edition.Copier(this); }
        public void Paste() { Edition.Coller(this); }
    }

    public class Selection : IPlage
    {
        readonly Window window;
        int debut, fin;
        internal Selection(Window window) { this.window = window; }
        public void Placer(int debut, int fin)
        {
            int n = Document.Contenu.Longueur;
            this.debut = Math.Max(0, Math.Min(debut, n));
            this.fin = Math.Max(this.debut, Math.Min(fin, n));
        }
        public Document Document { get { return window.Document; } }
        public Application Application { get { return window.Application; } }
        public int Start { get { return debut; } set { Placer(value, Math.Max(value, fin)); } }
        public int End { get { return fin; } set { Placer(Math.Min(debut, value), value); } }
        public Range Range { get { return new Range(Document, debut, fin); } }
        public string Text { get { return Edition.Texte(this); } set { Edition.DefinirTexte(this, value); } }
        public Find Find { get { return find ?? (find = new Find(this)); } }
        Find find;
        public Font Font { get { return new Font(this); } }
        public ParagraphFormat ParagraphFormat { get { return new ParagraphFormat(this); } }
        public HeaderFooter HeaderFooter { get { return Document.HeaderFooter; } }
        public Paragraphs Paragraphs { get { return new Paragraphs(Document, debut, fin); } }

        int Limite(object unit, bool fin)
        {
            var t = Document.Contenu.Texte;
            int u = unit == null ? (int)WdUnits.wdLine : Convert.ToInt32(unit);
            if (u == (int)WdUnits.wdStory) return fin ? Math.Max(0, t.Length - 1) : 0;
            // a line or a paragraph: there is no layout, a line is the paragraph
            int p = fin ? this.fin : debut;
            if (fin) { while (p < t.Length && "\r\a\f".IndexOf(t[p]) < 0) p++; return p; }
            while (p > 0 && "\r\a\f".IndexOf(t[p - 1]) < 0) p--;
            return p;
        }

        /// <summary>
        /// HomeKey and EndKey always return 1 here, whatever the distance moved, whereas Word
        /// returns how far the selection moved.
        /// </summary>
        public int HomeKey(object Unit = null, object Extend = null)
        {
            int p = Limite(Unit, false);
            if (Vrai(Extend)) Placer(p, fin); else Placer(p, p);
            return 1;
        }

        public int EndKey(object Unit = null, object Extend = null)
        {
            int p = Limite(Unit, true);
            if (Vrai(Extend)) Placer(debut, p); else Placer(p, p);
            return 1;
        }

        static bool Vrai(object extend) { return extend != null && (extend is bool ? (bool)extend : Convert.ToInt32(extend) == (int)WdMovementType.wdExtend); }

        /// <summary>
        /// Unit is ignored here, so moves are always in characters. The return value is the Count
        /// asked, minus one when a selection collapses, even when Placer stops at the start or end
        /// of the document; Word returns the units actually moved.
        /// </summary>
        public int MoveLeft(object Unit = null, object Count = null, object Extend = null)
        {
            int n = Count == null ? 1 : Convert.ToInt32(Count);
            if (Vrai(Extend)) { Placer(debut - n, fin); return n; }
            int p = debut;
            if (debut != fin) n--;
            Placer(p - n, p - n);
            return n;
        }

        public int MoveRight(object Unit = null, object Count = null, object Extend = null)
        {
            int n = Count == null ? 1 : Convert.ToInt32(Count);
            if (Vrai(Extend)) { Placer(debut, fin + n); return n; }
            int p = fin;
            if (debut != fin) n--;
            Placer(p + n, p + n);
            return n;
        }

        public void WholeStory() { Placer(0, Document.Contenu.Longueur); }
        public void Collapse(object Direction = null)
        {
            if (Direction != null && Convert.ToInt32(Direction) == (int)WdCollapseDirection.wdCollapseEnd) Placer(fin, fin); else Placer(debut, debut);
        }
        public void TypeText(string Text) { Edition.DefinirTexte(this, Text); Placer(fin, fin); }
        public void TypeParagraph() { TypeText("\r"); }
        public void TypeBackspace() { Edition.Supprimer(this, null, 1, true); }
        /// <summary>
        /// Always returns 1 here and always deletes characters, whereas Word returns the number of
        /// units deleted and honours Unit.
        /// </summary>
        public int Delete(object Unit = null, object Count = null) { Edition.Supprimer(this, Unit, Count, false); return 1; }
        public void InsertFile(string FileName, object Range = null, object ConfirmConversions = null, object Link = null, object Attachment = null)
        {
            Edition.Inserer(this, Edition.LireFichier(FileName));
            Placer(fin, fin);
        }
        public void Copy() { Edition.Copier(this); }
        public void Paste() { Edition.Coller(this); Placer(fin, fin); }
        public void Select() { window.Activate(); }
    }

    /// <summary>Find on a Range (searches in it, the range becomes the match) or on the Selection
    /// (searches from it, the selection becomes the match). Word's wildcards are read as a regex.</summary>
    public class Find
    {
        readonly IPlage plage;
        internal Find(IPlage plage) { this.plage = plage; }
        public string Text { get; set; } = "";
        public bool Forward { get; set; } = true;
        public WdFindWrap Wrap { get; set; } = WdFindWrap.wdFindStop;
        public bool MatchWildcards { get; set; }
        public bool MatchCase { get; set; }
        public bool MatchWholeWord { get; set; }
        /// <summary>
        /// Format is only stored; the search never looks at character formatting, unlike Word.
        /// </summary>
        public bool Format { get; set; }
        public Replacement Replacement { get; } = new Replacement();
        public void ClearFormatting() { Format = false; }

        public bool Execute(object FindText = null, object MatchCase = null, object MatchWholeWord = null, object MatchWildcards = null,
            object MatchSoundsLike = null, object MatchAllWordForms = null, object Forward = null, object Wrap = null, object Format = null,
            object ReplaceWith = null, object Replace = null, object MatchKashida = null, object MatchDiacritics = null,
            object MatchAlefHamza = null, object MatchControl = null)
        {
            if (FindText != null) Text = FindText.ToString();
            if (MatchCase != null) this.MatchCase = Convert.ToBoolean(MatchCase);
            if (MatchWholeWord != null) this.MatchWholeWord = Convert.ToBoolean(MatchWholeWord);
            if (MatchWildcards != null) this.MatchWildcards = Convert.ToBoolean(MatchWildcards);
            if (Forward != null) this.Forward = Convert.ToBoolean(Forward);
            // wdFindAsk behaves here as wdFindStop, with no question asked. MatchSoundsLike,
            // MatchAllWordForms, Format and the Kashida, diacritic, Alef Hamza and control options
            // are ignored.
            if (Wrap != null) this.Wrap = (WdFindWrap)Convert.ToInt32(Wrap);
            if (ReplaceWith != null) Replacement.Text = ReplaceWith.ToString();
            int remplacer = Replace == null ? 0 : Convert.ToInt32(Replace);

            var doc = plage.Document;
            var regex = new Regex(Motif(), RegexOptions.Singleline | (this.MatchCase ? RegexOptions.None : RegexOptions.IgnoreCase));
            bool dansPlage = plage is Range && plage.Start != plage.End && this.Wrap == WdFindWrap.wdFindStop;
            int debut = dansPlage ? plage.Start : 0, fin = dansPlage ? plage.End : doc.Contenu.Longueur;
            if (remplacer == (int)WdReplace.wdReplaceAll)
            {
                if (!dansPlage && this.Wrap == WdFindWrap.wdFindStop) { if (this.Forward) debut = plage.Start; else fin = plage.End; }
                bool trouve = false;
                for (int p = debut; ;)
                {
                    var m = regex.Match(doc.Contenu.Texte.ToString(0, fin), p);
                    if (!m.Success || m.Length == 0) break;
                    string nouveau = Remplacement(m);
                    var c = new Contenu();
                    c.Ajouter(nouveau, Edition.FormatA(doc, m.Index));
                    doc.Remplacer(m.Index, m.Index + m.Length, c);
                    fin += nouveau.Length - m.Length;
                    p = m.Index + nouveau.Length;
                    trouve = true;
                }
                return trouve;
            }
            string texte = doc.Contenu.Texte.ToString(0, fin);
            Match trouvee = null;
            if (this.Forward)
            {
                int depart = dansPlage ? debut : (plage is Selection ? plage.End : plage.Start);
                trouvee = Premier(regex, texte, depart, fin);
                if (trouvee == null && this.Wrap == WdFindWrap.wdFindContinue) trouvee = Premier(regex, texte, 0, fin);
            }
            else
            {
                int limite = plage.Start;
                trouvee = Dernier(regex, texte, debut, limite);
                if (trouvee == null && this.Wrap == WdFindWrap.wdFindContinue) trouvee = Dernier(regex, texte, 0, fin);
            }
            if (trouvee == null) return false;
            plage.Placer(trouvee.Index, trouvee.Index + trouvee.Length);
            if (remplacer == (int)WdReplace.wdReplaceOne)
            {
                string nouveau = Remplacement(trouvee);
                var c = new Contenu();
                c.Ajouter(nouveau, Edition.FormatA(doc, trouvee.Index));
                doc.Remplacer(trouvee.Index, trouvee.Index + trouvee.Length, c);
                plage.Placer(trouvee.Index, trouvee.Index + nouveau.Length);
            }
            return true;
        }

        static Match Premier(Regex r, string texte, int depart, int fin)
        {
            if (depart > fin) return null;
            var m = r.Match(texte, depart);
            return m.Success && m.Length > 0 ? m : null;
        }

        static Match Dernier(Regex r, string texte, int debut, int limite)
        {
            Match dernier = null;
            for (var m = r.Match(texte, debut); m.Success && m.Index + m.Length <= limite; m = m.NextMatch())
                if (m.Length > 0) dernier = m;
            return dernier;
        }

        string Remplacement(Match m)
        {
            string r = Replacement.Text.Replace("^p", "\r").Replace("^t", "\t").Replace("^&", m.Value);
            if (MatchWildcards) r = Regex.Replace(r, @"\\(\d)", g => m.Groups[int.Parse(g.Groups[1].Value)].Value);
            return r;
        }

        /// <summary>Word's search text as a regular expression.</summary>
        string Motif()
        {
            var sb = new StringBuilder();
            string t = Text;
            for (int i = 0; i < t.Length; i++)
            {
                char c = t[i];
                if (c == '^' && i + 1 < t.Length)
                {
                    char d = t[++i];
                    sb.Append(d == 'p' ? "\\r" : d == 't' ? "\\t" : d == '?' ? "." : d == '#' ? "\\d" : d == '$' ? "\\p{L}" : d == '^' ? "\\^" : Regex.Escape("^" + d));
                    continue;
                }
                if (!MatchWildcards) { sb.Append(Regex.Escape(c.ToString())); continue; }
                switch (c)
                {
                    case '\\': if (i + 1 < t.Length) sb.Append(Regex.Escape(t[++i].ToString())); break;
                    case '?': sb.Append('.'); break;
                    case '*': sb.Append(".*?"); break;
                    case '@': sb.Append('+'); break;
                    case '<': case '>': sb.Append("\\b"); break;
                    case '(': case ')': sb.Append(c); break;
                    case '{':
                        int f = t.IndexOf('}', i);
                        sb.Append(t.Substring(i, f - i + 1));
                        i = f;
                        break;
                    case '[':
                        int j = t.IndexOf(']', i + 2);
                        string classe = t.Substring(i + 1, j - i - 1);
                        bool non = classe.StartsWith("!") && classe.Length > 1;
                        if (non) classe = classe.Substring(1);
                        var cl = new StringBuilder(non ? "[^" : "[");
                        for (int k = 0; k < classe.Length; k++)
                            cl.Append(classe[k] == '-' && k > 0 && k < classe.Length - 1 ? "-" : "\\" + (classe[k] < 128 && !char.IsLetterOrDigit(classe[k]) ? classe[k].ToString() : "u" + ((int)classe[k]).ToString("x4")));
                        sb.Append(cl).Append(']');
                        i = j;
                        break;
                    default: sb.Append(Regex.Escape(c.ToString())); break;
                }
            }
            string motif = sb.ToString();
            return MatchWholeWord ? "\\b" + motif + "\\b" : motif;
        }
    }

    public class Replacement
    {
        public string Text { get; set; } = "";
        /// <summary>
        /// ClearFormatting does nothing, and a replacement never carries formatting here: the new
        /// text takes the format of the first matched character.
        /// </summary>
        public void ClearFormatting() { }
    }

    /// <summary>Character formatting of a stretch: Hidden is real (RTF \v); the others are RTF words.</summary>
    public class Font
    {
        readonly IPlage plage;
        internal Font(IPlage plage) { this.plage = plage; }
        IEnumerable<Format> Formats { get { return plage.Document.Contenu.Formats.Skip(plage.Start).Take(plage.End - plage.Start); } }
        public int Hidden
        {
            get
            {
                var f = Formats.ToList();
                if (f.Count == 0) f.Add(Edition.FormatA(plage.Document, plage.Start));
                return f.All(x => x.Masque) ? -1 : f.Any(x => x.Masque) ? 9999999 : 0;
            }
            set { plage.Document.Reformater(plage.Start, plage.End, f => f.Avec(value != 0)); }
        }
        int Mot(string mot, int defaut)
        {
            var f = Formats.FirstOrDefault() ?? Edition.FormatA(plage.Document, plage.Start);
            var m = Regex.Match(f.Car, @"\\" + mot + @"(-?\d+)(?![a-z])");
            return m.Success ? int.Parse(m.Groups[1].Value) : defaut;
        }
        void Mot(string mot, int? valeur)
        {
            plage.Document.Reformater(plage.Start, plage.End, f =>
                new Format(Regex.Replace(f.Car, @"\\" + mot + @"(-?\d+)?(?![a-z])", "") + (valeur == null ? "" : "\\" + mot + (valeur == 1 && mot.Length == 1 ? "" : valeur.ToString())), f.Par, f.Masque, f.Special));
        }
        /// <summary>
        /// Bold and Italic only ever read -1 or 0 here, so a mixed stretch or an empty one reads 0,
        /// whereas Word returns 9999999 (wdUndefined) for mixed formatting.
        /// </summary>
        public int Bold { get { return Formats.Any() && Formats.All(f => Regex.IsMatch(f.Car, @"\\b(?![a-z0])")) ? -1 : 0; } set { Mot("b", value != 0 ? (int?)1 : null); } }
        public int Italic { get { return Formats.Any() && Formats.All(f => Regex.IsMatch(f.Car, @"\\i(?![a-z0])")) ? -1 : 0; } set { Mot("i", value != 0 ? (int?)1 : null); } }
        /// <summary>
        /// Size reads only the first character of the stretch, or the one at Start when the stretch
        /// is empty. A mixed stretch gives that character's size, not 9999999 as in Word.
        /// </summary>
        public float Size { get { return Mot("fs", 24) / 2f; } set { Mot("fs", (int)(value * 2)); } }
        /// <summary>A colour the document's colour table does not hold is kept by the stand-in only.</summary>
        public WdColor Color { get; set; } = WdColor.wdColorAutomatic;
        /// <summary>
        /// Name is only stored here: setting it changes no character in the text, and reading it
        /// gives back only what was set, not the font in the text, unlike Word.
        /// </summary>
        public string Name { get; set; } = "";
    }

    /// <summary>Paragraph formatting of a stretch, as the RTF words of its paragraphs.</summary>
    public class ParagraphFormat
    {
        readonly IPlage plage;
        internal ParagraphFormat(IPlage plage) { this.plage = plage; }
        void Paragraphes(Func<string, string> changement)
        {
            var t = plage.Document.Contenu.Texte;
            int debut = plage.Start, fin = plage.End;
            while (debut > 0 && "\r\a\f".IndexOf(t[debut - 1]) < 0) debut--;
            while (fin < t.Length && (fin == debut || "\r\a\f".IndexOf(t[fin - 1]) < 0)) fin++;
            plage.Document.Reformater(debut, fin, f => f.AvecPar(changement(f.Par)));
        }
        string Par { get { return Edition.FormatA(plage.Document, plage.Start).Par; } }
        float Lire(string mot) { var m = Regex.Match(Par, @"\\" + mot + @"(-?\d+)"); return m.Success ? int.Parse(m.Groups[1].Value) / 20f : 0f; }
        void Ecrire(string mot, float points) { Paragraphes(p => Regex.Replace(p, @"\\" + mot + @"-?\d+", "") + "\\" + mot + (int)Math.Round(points * 20)); }
        public float FirstLineIndent { get { return Lire("fi"); } set { Ecrire("fi", value); } }
        public float LeftIndent { get { return Lire("li"); } set { Ecrire("li", value); } }
        public WdParagraphAlignment Alignment
        {
            get { return Par.Contains("\\qc") ? WdParagraphAlignment.wdAlignParagraphCenter : Par.Contains("\\qr") ? WdParagraphAlignment.wdAlignParagraphRight : Par.Contains("\\qj") ? WdParagraphAlignment.wdAlignParagraphJustify : WdParagraphAlignment.wdAlignParagraphLeft; }
            set { Paragraphes(p => Regex.Replace(p, @"\\q[lrcj]", "") + new[] { "\\ql", "\\qc", "\\qr", "\\qj" }[(int)value]); }
        }
        /// <summary>The style's name from the document's style sheet; set by name or Style.</summary>
        public object Style
        {
            get
            {
                string nom;
                // This returns the style's name as a string here, or "Normal" when the header
                // names no style of that number, whereas Word returns a Style object.
                return Rtf.Styles(plage.Document.Entete).TryGetValue(Rtf.NumeroStyle(Par), out nom) ? nom : "Normal";
            }
            set
            {
                var style = value as Style ?? plage.Document.Styles[value.ToString()];
                // A style numbered 0 removes the \s word, so the paragraph falls back to the style
                // that the getter reads when no number is found.
                Paragraphes(p => Regex.Replace(p, @"\\s\d+", "") + (style.Numero == 0 ? "" : "\\s" + style.Numero));
            }
        }
    }

    /// <summary>The PDF the stand-in prints and exports: Helvetica 11, 60 lines a page, long lines wrapped.</summary>
    internal static class Pdf
    {
        static List<string> Lignes(string texte)
        {
            var lignes = new List<string>();
            foreach (string paragraphe in texte.TrimEnd('\r').Split('\r'))
            {
                string reste = paragraphe;
                while (reste.Length > 95)
                {
                    int coupe = reste.LastIndexOf(' ', 95);
                    if (coupe <= 0) coupe = 95;
                    lignes.Add(reste.Substring(0, coupe));
                    reste = reste.Substring(coupe).TrimStart(' ');
                }
                lignes.Add(reste);
            }
            return lignes;
        }

        internal static int Pages(string texte) { return Math.Max(1, (Lignes(texte).Count + 59) / 60); }

        internal static void Ecrire(string texte, string fichier)
        {
            var lignes = Lignes(texte);
            int pages = Math.Max(1, (lignes.Count + 59) / 60);
            var objets = new List<string> { "<< /Type /Catalog /Pages 2 0 R >>", "", "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>" };
            var kids = new List<string>();
            for (int p = 0; p < pages; p++)
            {
                var contenu = new StringBuilder("BT /F1 11 Tf 50 800 Td 13 TL");
                foreach (string ligne in lignes.Skip(p * 60).Take(60))
                    contenu.Append("\n(" + ligne.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)").Replace('\t', ' ') + ") '");
                contenu.Append("\nET");
                objets.Add("<< /Length " + contenu.Length + " >>\nstream\n" + contenu + "\nendstream");
                objets.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " + objets.Count + " 0 R >>");
                kids.Add(objets.Count + " 0 R");
            }
            objets[1] = "<< /Type /Pages /Kids [" + string.Join(" ", kids) + "] /Count " + pages + " >>";
            var pdf = new StringBuilder("%PDF-1.4\n");
            var positions = new List<int>();
            for (int i = 0; i < objets.Count; i++)
            {
                positions.Add(pdf.Length);
                pdf.Append((i + 1) + " 0 obj\n" + objets[i] + "\nendobj\n");
            }
            int xref = pdf.Length;
            pdf.Append("xref\n0 " + (objets.Count + 1) + "\n0000000000 65535 f \n");
            foreach (int p in positions) pdf.Append(p.ToString("D10") + " 00000 n \n");
            pdf.Append("trailer\n<< /Size " + (objets.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            File.WriteAllBytes(fichier, Encoding.GetEncoding(1252).GetBytes(pdf.ToString()));
        }
    }
}

namespace Microsoft.Office.Core
{
    /// <summary>Custom document properties (RTF \userprops): name, value.</summary>
    public class DocumentProperties : IEnumerable
    {
        readonly List<DocumentProperty> liste = new List<DocumentProperty>();
        public int Count { get { return liste.Count; } }
        public DocumentProperty this[object Index]
        {
            get
            {
                var p = Index is string ? liste.FirstOrDefault(x => string.Equals(x.Name, (string)Index, StringComparison.OrdinalIgnoreCase)) : liste.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                if (p == null) throw new ArgumentException("Invalid procedure call or argument");
                return p;
            }
        }
        public DocumentProperty Add(string Name, bool LinkToContent, object Type = null, object Value = null, object LinkSource = null)
        {
            // LinkToContent, Type and LinkSource are ignored here, so the value keeps whatever
            // .NET type it was given and no link is made, unlike Word.
            var p = new DocumentProperty(Name) { Value = Value };
            liste.Add(p);
            return p;
        }
        public IEnumerator GetEnumerator() { return liste.ToList().GetEnumerator(); }
    }

    public class DocumentProperty
    {
        internal DocumentProperty(string name) { Name = name; }
        public string Name { get; }
        public object Value { get; set; }
    }
}
