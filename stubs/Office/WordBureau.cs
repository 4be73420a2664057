// Part of the Word stand-in (Word.cs): what the desktop shows of Word, and the little a person does
// there. Each window of a visible document of a visible Word is a plain top-level window titled as
// Word titles it ("AC_1234.doc - Word"), made on the thread that made the Application, which the
// program pumps in its own loops (Application.DoEvents). It shows the document's visible text as it
// stands and follows the program's changes. What the person types goes into the document where the
// caret stands (Selection.TypeText); Backspace and Delete remove the character shown before or after
// it; the fields, bookmarks and variables around stay whole. Ctrl+S saves (Document.Save); Ctrl+W
// and the window's own close close the document as Document.Close does (a changed document asks
// whether to save it). A read-only document shows read-only. A program that lists the desktop's
// windows by their titles (the win32 stand-in) finds them. Without a display there is none.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Microsoft.Office.Interop.Word
{
    static class Bureau
    {
        static readonly Dictionary<Window, FenetreWord> fenetres = new Dictionary<Window, FenetreWord>();

        /// <summary>Brings the desktop in line with the application: a window for each of its visible
        /// windows while it is visible, under its document's current name; none for the others.
        /// placer puts them where the application stands (Move, Resize: points, 4/3 of a pixel).</summary>
        internal static void Montrer(Application app, bool placer = false)
        {
            if (Environment.GetEnvironmentVariable("DISPLAY") == null) return;
            if (System.Threading.Thread.CurrentThread != app.Fil)
            {
                FenetreWord autre;
                lock (fenetres) autre = fenetres.Values.FirstOrDefault(f => f.Fenetre.Application == app && f.IsHandleCreated);
                if (autre != null) autre.BeginInvoke(new Action(() => Montrer(app, placer)));
                return;
            }
            lock (fenetres)
            {
                foreach (var w in fenetres.Keys.Where(w => w.Application == app && !(app.Visible && w.Visible && app.ListeFenetres.Contains(w))).ToList())
                {
                    fenetres[w].Retiree = true;
                    fenetres[w].Close();
                    fenetres[w].Dispose();
                    fenetres.Remove(w);
                }
                foreach (var w in app.ListeFenetres.Where(w => app.Visible && w.Visible).ToList())
                {
                    FenetreWord f;
                    bool nouvelle = !fenetres.TryGetValue(w, out f);
                    if (nouvelle) fenetres[w] = f = new FenetreWord(w);
                    f.Text = w.Document.Name + " - Word";
                    if (nouvelle || placer) f.SetBounds(app.Left * 4 / 3, app.Top * 4 / 3, app.Width * 4 / 3, app.Height * 4 / 3);
                    if (nouvelle) f.Show();
                }
            }
        }

        internal static int Handle(Window w)
        {
            FenetreWord f;
            lock (fenetres) return fenetres.TryGetValue(w, out f) ? (int)f.Handle : 0;
        }
    }

    /// <summary>The text of a window (of Excel's too): a key goes to the window first (Touche), and is
    /// the text box's own only when the window leaves it.</summary>
    sealed class ZoneTexte : TextBox
    {
        internal Func<Keys, bool> Touche;
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData) { return Touche(keyData) || base.ProcessCmdKey(ref msg, keyData); }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (Touche(e.KeyData)) e.Handled = e.SuppressKeyPress = true; else base.OnKeyDown(e);
        }
    }

    /// <summary>A window of a document, as the person sees it: its caret is the window's Selection.</summary>
    sealed class FenetreWord : Form
    {
        internal readonly Window Fenetre;
        internal bool Retiree;   // closed by Word, not by the person
        readonly ZoneTexte zone = new ZoneTexte { Multiline = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill, HideSelection = false };
        readonly Timer minuterie = new Timer { Interval = 200 };
        List<int> positions = new List<int>();   // for each character shown, its position in the story
        int version = -1;

        internal FenetreWord(Window fenetre)
        {
            Fenetre = fenetre;
            StartPosition = FormStartPosition.Manual;
            zone.Touche = Touche;
            zone.KeyPress += (s, e) =>
            {
                e.Handled = true;
                if (e.KeyChar == '\r' || !char.IsControl(e.KeyChar)) Editer(() => Taper(e.KeyChar.ToString()));
            };
            Controls.Add(zone);
            minuterie.Tick += (s, e) => Afficher();
            Shown += (s, e) => { Afficher(); minuterie.Start(); };
            FormClosing += (s, e) =>
            {
                if (Retiree) return;
                e.Cancel = true;
                BeginInvoke(new Action(() => Fenetre.Document.Fermer(null, true)));
            };
            FormClosed += (s, e) => minuterie.Dispose();
        }

        Document Doc { get { return Fenetre.Document; } }

        /// <summary>Shows the text when it changed, the caret at the Selection.</summary>
        void Afficher()
        {
            zone.ReadOnly = Doc.ReadOnly || Doc.ProtectionType == WdProtectionType.wdAllowOnlyReading;
            if (version == Doc.Version) return;
            var p = new List<int>();
            string texte = Doc.Contenu.TexteVisible(p);
            // Word puts no caret after the last paragraph mark: it is left out.
            if (p.Count > 0 && p.Last() == Doc.Contenu.Longueur - 1 && texte.EndsWith("\r")) { texte = texte.Substring(0, texte.Length - 1); p.RemoveAt(p.Count - 1); }
            positions = new List<int>();
            for (int i = 0; i < texte.Length; i++)
            {
                positions.Add(p[i]);
                if (texte[i] == '\r') positions.Add(p[i]);   // shown as \r\n
            }
            zone.Text = texte.Replace("\r", "\r\n");
            version = Doc.Version;
            zone.SelectionStart = positions.Count(x => x < Fenetre.Selection.Start);
            zone.ScrollToCaret();
        }

        /// <summary>Where what is typed at the caret k goes: after the character shown before it,
        /// past the ends of the fields that character closes (Word types after a field, not into its end).</summary>
        int Position(int k)
        {
            if (k <= 0 || positions.Count == 0) return 0;
            int p = positions[Math.Min(k, positions.Count) - 1] + 1;
            while (p < Doc.Contenu.Longueur - 1 && Doc.Contenu.Texte[p] == '\u0015') p++;
            return p;
        }

        /// <summary>A change by the person, on the text as it stands now, unless it is read-only.</summary>
        void Editer(Action changement)
        {
            Afficher();
            if (zone.ReadOnly) return;
            if (zone.SelectionLength > 0)
            {
                int k = zone.SelectionStart;
                Effacer(k, zone.SelectionLength);
                Apres(Position(k));
            }
            changement?.Invoke();
        }

        void Taper(string texte)
        {
            int p = Position(zone.SelectionStart);
            Fenetre.Selection.Placer(p, p);
            Fenetre.Selection.TypeText(texte);
            Apres(p + texte.Length);
        }

        /// <summary>Removes the characters shown from k to k + n, not the field marks or hidden text between them.</summary>
        void Effacer(int k, int n)
        {
            foreach (int p in positions.Skip(k).Take(n).Distinct().OrderByDescending(x => x))
                if (Doc.Contenu.Texte[p] != '\a') Doc.Remplacer(p, p + 1, new Contenu());
        }

        /// <summary>Shows the changed text, the caret (the Selection) at the position p of the story.</summary>
        void Apres(int p)
        {
            Fenetre.Selection.Placer(p, p);
            version = -1;
            Afficher();
        }

        bool Touche(Keys touche)
        {
            try
            {
                if (touche == (Keys.Control | Keys.S)) Doc.Save();
                else if (touche == (Keys.Control | Keys.W)) Doc.Fermer(null, true);
                else if (touche == Keys.Back || touche == Keys.Delete)
                    Editer(zone.SelectionLength > 0 ? (Action)null : () =>
                    {
                        int k = zone.SelectionStart;
                        if (touche == Keys.Back) k -= k >= 2 && zone.Text[k - 1] == '\n' ? 2 : 1;
                        if (k < 0 || k >= positions.Count) return;
                        Effacer(k, 1);
                        Apres(Position(k));
                    });
                // the text box's own editing (paste, cut, undo) would not reach the document
                else return touche == (Keys.Control | Keys.V) || touche == (Keys.Control | Keys.X) || touche == (Keys.Control | Keys.Z) || touche == (Keys.Shift | Keys.Insert) || touche == (Keys.Shift | Keys.Delete);
            }
            catch (COMException e) { MessageBox.Show(e.Message, "Microsoft Word"); }
            return true;
        }
    }
}
