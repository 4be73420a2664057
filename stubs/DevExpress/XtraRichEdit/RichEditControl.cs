// Stand-in for DevExpress.XtraRichEdit's RichEditControl, with only the members RaoVB calls: a WinForms
// RichTextBox whose Document is the API.Native document over the box's text (a position is a
// character offset). The document's default character properties are the box's font; its default
// paragraph alignment is written into each paragraph of the RTF it gives (the box keeps characters
// and their fonts, not paragraph formats, and inserted RTF keeps its own character formatting with
// either InsertOptions). The scroll bar options are the box's scroll bars; it has no rulers. Its
// page-based view counts pages of 46 lines of 90 characters (A4 in Times New Roman 12).
using System;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraRichEdit.API.Native;

namespace DevExpress.XtraRichEdit
{
    public enum RichEditScrollbarVisibility { Auto, Visible, Hidden }

    public class ScrollbarOptions
    {
        readonly Action changee;
        RichEditScrollbarVisibility visibility;
        internal ScrollbarOptions(Action changee) { this.changee = changee; }
        public RichEditScrollbarVisibility Visibility { get { return visibility; } set { visibility = value; changee(); } }
    }

    public class RichEditControlOptions
    {
        internal RichEditControlOptions(Action barresChangees)
        {
            HorizontalScrollbar = new ScrollbarOptions(barresChangees);
            VerticalScrollbar = new ScrollbarOptions(barresChangees);
        }

        public RulerOptions HorizontalRuler { get; } = new RulerOptions();
        public RulerOptions VerticalRuler { get; } = new RulerOptions();
        public ScrollbarOptions HorizontalScrollbar { get; }
        public ScrollbarOptions VerticalScrollbar { get; }
    }

    public class RichEditControl : RichTextBox
    {
        readonly DocumentBoite document;
        readonly VuePages vue;
        BorderStyles bordure;

        public RichEditControl()
        {
            document = new DocumentBoite(this);
            vue = new VuePages(this);
            Options = new RichEditControlOptions(AppliquerBarres);
        }

        public Document Document { get { return document; } }
        public RichEditControlOptions Options { get; }
        public RichEditView ActiveView { get { return vue; } }
        public string RtfText { get { return document.RtfText; } set { document.RtfText = value; } }

        public new BorderStyles BorderStyle
        {
            get { return bordure; }
            set
            {
                bordure = value;
                base.BorderStyle = value == BorderStyles.Simple ? System.Windows.Forms.BorderStyle.FixedSingle : System.Windows.Forms.BorderStyle.Fixed3D;
            }
        }

        /// <summary>Hidden: no bar; Auto: a bar when needed; Visible: always a bar.</summary>
        void AppliquerBarres()
        {
            RichEditScrollbarVisibility h = Options.HorizontalScrollbar.Visibility, v = Options.VerticalScrollbar.Visibility;
            int barres = (h != RichEditScrollbarVisibility.Hidden ? 1 : 0) | (v != RichEditScrollbarVisibility.Hidden ? 2 : 0);
            bool forcees = h == RichEditScrollbarVisibility.Visible || v == RichEditScrollbarVisibility.Visible;
            ScrollBars = (RichTextBoxScrollBars)(barres != 0 && forcees ? barres | 16 : barres);
        }
    }

    class Position : DocumentPosition
    {
        readonly int valeur;
        internal Position(int valeur) { this.valeur = valeur; }
        public int ToInt() { return valeur; }
        public override string ToString() { return valeur.ToString(); }
    }

    class Plage : DocumentRange
    {
        readonly int debut, longueur;
        internal Plage(int debut, int longueur) { this.debut = debut; this.longueur = longueur; }
        public DocumentPosition Start { get { return new Position(debut); } }
        public DocumentPosition End { get { return new Position(debut + longueur); } }
        public int Length { get { return longueur; } }
    }

    /// <summary>The document of a RichEditControl, with its default character and paragraph properties.</summary>
    class DocumentBoite : Document, CharacterPropertiesBase, ParagraphPropertiesBase
    {
        readonly RichTextBox boite;
        string police;
        internal DocumentBoite(RichTextBox boite) { this.boite = boite; police = boite.Font.Name; }

        public DocumentRange Range { get { return new Plage(0, boite.TextLength); } }
        public DocumentRange Selection
        {
            get { return new Plage(boite.SelectionStart, boite.SelectionLength); }
            set { boite.Select(value.Start.ToInt(), value.Length); }
        }
        public DocumentPosition CaretPosition { get { return new Position(boite.SelectionStart); } set { boite.Select(value.ToInt(), 0); } }
        public string RtfText { get { return Paragraphes(boite.Rtf); } set { boite.Rtf = value; } }
        public CharacterPropertiesBase DefaultCharacterProperties { get { return this; } }
        public ParagraphPropertiesBase DefaultParagraphProperties { get { return this; } }

        public string FontName { get { return police; } set { police = value; boite.Font = new Font(value, boite.Font.SizeInPoints); } }
        public float? FontSize { get { return boite.Font.SizeInPoints; } set { boite.Font = new Font(police, value ?? boite.Font.SizeInPoints); } }
        public ParagraphAlignment? Alignment { get; set; }
        public ParagraphFirstLineIndent? FirstLineIndentType { get; set; }

        public DocumentRange CreateRange(DocumentPosition start, int length) { return new Plage(start.ToInt(), length); }

        public DocumentRange InsertRtfText(DocumentPosition pos, string rtfText)
        {
            return InsertRtfText(pos, rtfText, InsertOptions.MatchDestinationFormatting);
        }

        /// <summary>
        /// Inserts at pos; the selection stays on the same text. The RTF is read by a box of its own (in
        /// the default font where it names none) and copied run by run (text, font, colour), as the
        /// box's own RTF insertion drops paragraph ends.
        /// </summary>
        public DocumentRange InsertRtfText(DocumentPosition pos, string rtfText, InsertOptions insertOptions)
        {
            int debut = pos.ToInt(), selection = boite.SelectionStart, longueur = boite.SelectionLength;
            string texte;
            using (var source = new RichTextBox { Font = boite.Font, Rtf = rtfText })
            {
                texte = source.Text;
                for (int i = 0, j; i < texte.Length; i = j)
                {
                    source.Select(i, 1);
                    Font police = source.SelectionFont;
                    Color couleur = source.SelectionColor;
                    for (j = i + 1; j < texte.Length; j++)
                    {
                        source.Select(j, 1);
                        if (!police.Equals(source.SelectionFont) || source.SelectionColor != couleur) break;
                    }
                    boite.Select(debut + i, 0);
                    boite.SelectedText = texte.Substring(i, j - i);
                    boite.Select(debut + i, j - i);
                    boite.SelectionFont = police;
                    boite.SelectionColor = couleur;
                }
            }
            boite.Select(selection >= debut ? selection + texte.Length : selection, longueur);
            return new Plage(debut, texte.Length);
        }

        public string GetRtfText(DocumentRange range)
        {
            int selection = boite.SelectionStart, longueur = boite.SelectionLength;
            boite.Select(range.Start.ToInt(), range.Length);
            string rtf = boite.SelectedRtf;
            boite.Select(selection, longueur);
            return Paragraphes(rtf);
        }

        public void Delete(DocumentRange range)
        {
            boite.Select(range.Start.ToInt(), range.Length);
            boite.SelectedText = "";
        }

        public void BeginUpdate() { boite.SuspendLayout(); }
        public void EndUpdate() { boite.ResumeLayout(); }

        /// <summary>The RTF with the default alignment on each paragraph that sets none.</summary>
        string Paragraphes(string rtf)
        {
            if (Alignment == null) return rtf;
            return Regex.Replace(rtf, @"\\pard(?![a-z])(?!\\q[lrcj])", "\\pard" + new[] { "\\ql", "\\qr", "\\qc", "\\qj" }[(int)Alignment]);
        }
    }

    class VuePages : PageBasedRichEditView
    {
        readonly RichTextBox boite;
        internal VuePages(RichTextBox boite) { this.boite = boite; }
        public override int PageCount
        {
            get { return Math.Max(1, (boite.Text.Split('\n').Sum(p => Math.Max(1, (p.Length + 89) / 90)) + 45) / 46); }
        }
    }
}
