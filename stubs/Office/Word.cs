// Stand-in for Word's interop types (Microsoft.Office.Interop.Word), with only the members the
// programs call. There is no Word: a document is the text of the file it is opened from (an RTF
// file loses its control words), kept in memory; ExportAsFixedFormat writes that text as a plain
// PDF (Helvetica, one line of text a line of the PDF).
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Word
{
    public enum WdExportFormat { wdExportFormatPDF = 17, wdExportFormatXPS = 18 }

    [ProgId("Word.Application")]
    public class Application
    {
        readonly Documents documents = new Documents();
        public bool Visible { get; set; }
        public Documents Documents { get { return documents; } }
        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { documents.Liste.Clear(); }
    }

    public class Documents
    {
        internal readonly List<Document> Liste = new List<Document>();

        public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null)
        {
            string chemin = FileName.ToString();
            if (!File.Exists(chemin)) throw new COMException("Sorry, we couldn't find your file. (" + chemin + ")");
            string texte = File.ReadAllText(chemin, Encoding.GetEncoding(28591));
            if (texte.StartsWith("{\\rtf"))
                texte = Regex.Replace(Regex.Replace(texte, @"\\par ?", "\n"), @"\{\\\*[^{}]*\}|\\'[0-9a-f]{2}|\\[a-z]+-?\d* ?|[{}]|\r", "");
            var document = new Document(this, texte.Trim('\n', ' '));
            Liste.Add(document);
            return document;
        }
    }

    public class Document
    {
        readonly Documents documents;
        internal Document(Documents documents, string texte) { this.documents = documents; Text = texte; }
        internal string Text { get; }

        public void ExportAsFixedFormat(string OutputFileName, WdExportFormat ExportFormat, bool OpenAfterExport = false)
        {
            if (ExportFormat != WdExportFormat.wdExportFormatPDF) throw new COMException("Only PDF is exported here.");
            var contenu = new StringBuilder("BT /F1 11 Tf 50 800 Td 14 TL");
            foreach (string ligne in Text.Split('\n'))
                contenu.Append("\n(" + ligne.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ") '");
            contenu.Append("\nET");
            string[] objets = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
                "<< /Length " + contenu.Length + " >>\nstream\n" + contenu + "\nendstream" };
            var pdf = new StringBuilder("%PDF-1.4\n");
            var positions = new List<int>();
            for (int i = 0; i < objets.Length; i++)
            {
                positions.Add(pdf.Length);
                pdf.Append((i + 1) + " 0 obj\n" + objets[i] + "\nendobj\n");
            }
            int xref = pdf.Length;
            pdf.Append("xref\n0 " + (objets.Length + 1) + "\n0000000000 65535 f \n");
            foreach (int p in positions) pdf.Append(p.ToString("D10") + " 00000 n \n");
            pdf.Append("trailer\n<< /Size " + (objets.Length + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            File.WriteAllBytes(OutputFileName, Encoding.GetEncoding(28591).GetBytes(pdf.ToString()));
        }

        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { documents.Liste.Remove(this); }
    }
}
