// Part of the Excel stand-in (Excel.cs): what the desktop shows of Excel, and the little a person
// does there. Each workbook of a visible Excel is a plain top-level window titled "<name> - Excel",
// made on the thread that made the Application, which the program pumps in its own loops
// (Application.DoEvents). It shows the workbook's rows, a line each with its cells separated by tabs,
// follows the program's changes and is edited as text. Ctrl+S saves (Workbook.Save); Ctrl+W and the
// window's own close close the workbook as Workbook.Close does (a changed workbook asks whether to
// save it). A read-only workbook shows read-only. Without a display there is none.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Microsoft.Office.Interop.Excel
{
    static class Bureau
    {
        static readonly Dictionary<Workbook, FenetreExcel> fenetres = new Dictionary<Workbook, FenetreExcel>();

        /// <summary>Brings the desktop in line with the application: a window for each of its
        /// workbooks while it is visible, none for the others.</summary>
        internal static void Montrer(Application app)
        {
            if (Environment.GetEnvironmentVariable("DISPLAY") == null) return;
            if (System.Threading.Thread.CurrentThread != app.Fil)
            {
                FenetreExcel autre;
                lock (fenetres) autre = fenetres.Values.FirstOrDefault(f => f.Classeur.Parent == app && f.IsHandleCreated);
                if (autre != null) autre.BeginInvoke(new Action(() => Montrer(app)));
                return;
            }
            lock (fenetres)
            {
                foreach (var c in fenetres.Keys.Where(c => c.Parent == app && !(app.Visible && app.Workbooks.Liste.Contains(c))).ToList())
                {
                    fenetres[c].Retiree = true;
                    fenetres[c].Close();
                    fenetres[c].Dispose();
                    fenetres.Remove(c);
                }
                foreach (var c in app.Workbooks.Liste.Where(c => app.Visible && !fenetres.ContainsKey(c)).ToList())
                {
                    var f = fenetres[c] = new FenetreExcel(c) { Text = c.Name + " - Excel", StartPosition = FormStartPosition.Manual };
                    f.SetBounds(0, 0, 800, 600);
                    f.Show();
                }
            }
        }
    }

    /// <summary>The window of a workbook, as the person sees it.</summary>
    sealed class FenetreExcel : Form
    {
        internal readonly Workbook Classeur;
        internal bool Retiree;   // closed by Excel, not by the person
        readonly Word.ZoneTexte zone = new Word.ZoneTexte { Multiline = true, AcceptsTab = true, WordWrap = false, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill };
        readonly Timer minuterie = new Timer { Interval = 200 };
        string affiche;   // the sheet's text as last shown or typed

        internal FenetreExcel(Workbook classeur)
        {
            Classeur = classeur;
            zone.Touche = Touche;
            zone.ReadOnly = classeur.ReadOnly;
            zone.TextChanged += (s, e) =>
            {
                if (zone.Text == Ecran(affiche)) return;
                Classeur.Texte = zone.Text.Replace("\r\n", "\n");
                affiche = Classeur.Texte;
            };
            Controls.Add(zone);
            minuterie.Tick += (s, e) => Afficher();
            Shown += (s, e) => { Afficher(); zone.Select(0, 0); minuterie.Start(); };
            FormClosing += (s, e) =>
            {
                if (Retiree) return;
                e.Cancel = true;
                BeginInvoke(new Action(() => Classeur.Fermer(null, null, true)));
            };
            FormClosed += (s, e) => minuterie.Dispose();
        }

        static string Ecran(string texte) { return texte == null ? null : texte.Replace("\r\n", "\n").Replace("\n", "\r\n"); }

        /// <summary>Shows the sheet when the program changed it.</summary>
        void Afficher()
        {
            if (Classeur.Texte == affiche) return;
            affiche = Classeur.Texte;
            zone.Text = Ecran(affiche);
        }

        bool Touche(Keys touche)
        {
            try
            {
                if (touche == (Keys.Control | Keys.S)) Classeur.Save();
                else if (touche == (Keys.Control | Keys.W)) Classeur.Fermer(null, null, true);
                else return false;
            }
            catch (COMException e) { MessageBox.Show(e.Message, "Microsoft Excel"); }
            return true;
        }
    }
}
