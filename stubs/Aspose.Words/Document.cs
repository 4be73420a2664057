// Stand-in for Aspose.Words' Document and DocumentBuilder, with only the members RaoVB calls. A
// document is a list of paragraphs and tables (Aspose.Words.Tables.Table: rows of cell texts). It is
// read from an RTF file (paragraphs, tables, accented letters; other groups and formatting are
// dropped) or from a text file (a paragraph a line), and saved by the name's extension: ".txt" as
// text (a table row a line, its cells separated by tabs), any other as RTF, the form the run tree's
// .doc files take. As no licence can be set (see License), a saved document starts with the
// evaluation notice.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Aspose.Words.Tables;

namespace Aspose.Words
{
    public class Document
    {
        const string Evaluation = "Evaluation Only. Created with Aspose.Words.";
        static readonly Encoding Ansi = Encoding.GetEncoding(1252);

        /// <summary>Paragraphs (StringBuilder) and tables, in order; the last paragraph is where a builder writes.</summary>
        internal readonly List<object> Blocs = new List<object>();

        public Document() { Blocs.Add(new StringBuilder()); }

        public Document(string fileName)
        {
            string texte = File.ReadAllText(fileName, Ansi);
            if (texte.StartsWith("{\\rtf")) LireRtf(texte);
            else Blocs.AddRange(texte.Split('\n').Select(l => (object)new StringBuilder(l.TrimEnd('\r'))));
            if (!(Blocs.LastOrDefault() is StringBuilder)) Blocs.Add(new StringBuilder());
        }

        /// <summary>Saves every paragraph with its end mark but the last, which goes on to the end of the file.</summary>
        public void Save(string fileName)
        {
            var blocs = new List<object> { new StringBuilder(Evaluation) }.Concat(Blocs).ToList();
            bool texte = Path.GetExtension(fileName).Equals(".txt", StringComparison.OrdinalIgnoreCase);
            var sortie = new StringBuilder(texte ? "" : "{\\rtf1\\ansi\\ansicpg1252\\deff0{\\fonttbl{\\f0 Times New Roman;}}\r\n");
            for (int b = 0; b < blocs.Count; b++)
                if (blocs[b] is Table table)
                    foreach (List<string> ligne in table.Rows)
                        if (texte) sortie.Append(string.Join("\t", ligne) + "\r\n");
                        else
                        {
                            sortie.Append("\\trowd");
                            for (int k = 1; k <= ligne.Count; k++) sortie.Append("\\cellx" + k * 9000 / ligne.Count);
                            foreach (string cellule in ligne) sortie.Append("\\pard\\intbl\\f0\\fs24 " + Echapper(cellule) + "\\cell");
                            sortie.Append("\\row\r\n");
                        }
                else if (texte) sortie.Append(blocs[b] + (b < blocs.Count - 1 ? "\r\n" : ""));
                else sortie.Append("\\pard\\plain\\f0\\fs24 " + Echapper(blocs[b].ToString()) + (b < blocs.Count - 1 ? "\\par\r\n" : ""));
            if (texte) File.WriteAllText(fileName, sortie.ToString(), new UTF8Encoding(false));
            else File.WriteAllText(fileName, sortie.Append("}").ToString(), Ansi);
        }

        static string Echapper(string texte)
        {
            var sortie = new StringBuilder();
            foreach (char c in texte)
                if (c == '\\' || c == '{' || c == '}') sortie.Append('\\').Append(c);
                else if (c == '\n') sortie.Append("\\line ");
                else if (c == '\t') sortie.Append("\\tab ");
                else if (c < 128) sortie.Append(c);
                else if (Ansi.GetString(Ansi.GetBytes(c.ToString())) == c.ToString()) sortie.Append("\\'" + Ansi.GetBytes(c.ToString())[0].ToString("x2"));
                else sortie.Append("\\u" + (short)c + "?");
            return sortie.ToString();
        }

        /// <summary>Reads the text of the RTF: \par ends a paragraph, \cell a cell, \row a table row.</summary>
        void LireRtf(string rtf)
        {
            var pile = new Stack<bool>();
            bool ignorer = false, dansTable = false;
            var paragraphe = new StringBuilder();
            Table table = null;
            List<string> ligne = null;
            Action fermerTable = () => { if (table != null) Blocs.Add(table); table = null; };
            for (int i = 0; i < rtf.Length;)
            {
                char c = rtf[i++];
                if (c == '{') pile.Push(ignorer);
                else if (c == '}') ignorer = pile.Count > 0 && pile.Pop();
                else if (c == '\r' || c == '\n') { }
                else if (c != '\\') { if (!ignorer) paragraphe.Append(c); }
                else if (i < rtf.Length && rtf[i] == '\'')
                {
                    if (!ignorer) paragraphe.Append(Ansi.GetString(new[] { byte.Parse(rtf.Substring(i + 1, 2), NumberStyles.HexNumber) }));
                    i += 3;
                }
                else if (i < rtf.Length && !char.IsLetter(rtf[i]))
                {
                    char symbole = rtf[i++];
                    if (symbole == '*') ignorer = true;
                    else if (!ignorer && (symbole == '\\' || symbole == '{' || symbole == '}')) paragraphe.Append(symbole);
                }
                else
                {
                    int debut = i;
                    while (i < rtf.Length && char.IsLetter(rtf[i])) i++;
                    string mot = rtf.Substring(debut, i - debut);
                    int debutParametre = i;
                    if (i < rtf.Length && rtf[i] == '-') i++;
                    while (i < rtf.Length && char.IsDigit(rtf[i])) i++;
                    string parametre = rtf.Substring(debutParametre, i - debutParametre);
                    if (i < rtf.Length && rtf[i] == ' ') i++;
                    if (mot == "fonttbl" || mot == "colortbl" || mot == "stylesheet" || mot == "info" || mot == "pict" || mot == "header" || mot == "footer") ignorer = true;
                    if (ignorer) continue;
                    switch (mot)
                    {
                        case "pard": dansTable = false; break;
                        case "intbl": dansTable = true; break;
                        case "tab": paragraphe.Append('\t'); break;
                        case "line": paragraphe.Append('\n'); break;
                        case "u": paragraphe.Append((char)short.Parse(parametre)); if (i < rtf.Length && rtf[i] != '\\' && rtf[i] != '{' && rtf[i] != '}') i++; break;
                        case "par":
                            if (dansTable) paragraphe.Append('\n');
                            else { fermerTable(); Blocs.Add(new StringBuilder(paragraphe.ToString())); paragraphe.Clear(); }
                            break;
                        case "cell": (ligne = ligne ?? new List<string>()).Add(paragraphe.ToString().TrimEnd('\n')); paragraphe.Clear(); break;
                        case "row": (table = table ?? new Table()).Rows.Add(ligne ?? new List<string>()); ligne = null; break;
                    }
                }
            }
            fermerTable();
            Blocs.Add(paragraphe);
        }
    }

    public class DocumentBuilder
    {
        readonly Document document;
        public DocumentBuilder(Document doc) { document = doc; }

        /// <summary>Writes the text and ends the paragraph.</summary>
        public void Writeln(string text)
        {
            ((StringBuilder)document.Blocs[document.Blocs.Count - 1]).Append(text);
            document.Blocs.Add(new StringBuilder());
        }
    }
}

namespace Aspose.Words.Tables
{
    /// <summary>A table of a document: its rows, each the texts of its cells.</summary>
    public class Table
    {
        internal readonly List<List<string>> Rows = new List<List<string>>();
    }
}
