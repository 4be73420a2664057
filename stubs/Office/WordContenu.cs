// Stand-in for Word (see Word.cs): the text of a document and its formatting as the stand-in keeps
// them, read from and written to RTF or plain text. No Word code: written from the RTF
// specification and from what the programs' callers read back.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>The formatting of one character: its RTF character words, its paragraph's words, hidden
    /// text, and for a row end its row definition or "\sect" for a section break.</summary>
    internal sealed class Format
    {
        internal static readonly Format Normal = new Format("", "", false, null);
        internal readonly string Car, Par, Special;
        internal readonly bool Masque;
        internal Format(string car, string par, bool masque, string special) { Car = car; Par = par; Masque = masque; Special = special; }
        internal Format Avec(bool masque) { return masque == Masque ? this : new Format(Car, Par, masque, Special); }
        internal Format AvecPar(string par) { return par == Par ? this : new Format(Car, par, Masque, Special); }
        internal Format SansSpecial() { return Special == null ? this : new Format(Car, Par, Masque, null); }
    }

    /// <summary>A story: Word's characters (\r paragraph, \a cell or row end, \v line break, \f page or
    /// section break, \u0013 code \u0014 result \u0015 a field, \u0001 a picture or object, \u0002 a
    /// footnote), one Format a character, the raw RTF of each object character, the bookmarks.</summary>
    internal sealed class Contenu
    {
        internal readonly StringBuilder Texte = new StringBuilder();
        internal readonly List<Format> Formats = new List<Format>();
        internal readonly List<string> Objets = new List<string>();
        internal readonly Dictionary<string, int[]> Signets = new Dictionary<string, int[]>(StringComparer.OrdinalIgnoreCase);

        internal int Longueur { get { return Texte.Length; } }

        internal static bool EstObjet(char c) { return c == '\u0001' || c == '\u0002'; }

        internal void Ajouter(char c, Format f) { Texte.Append(c); Formats.Add(f); }

        internal void Ajouter(string s, Format f) { foreach (char c in s) Ajouter(c, f); }

        int ObjetsAvant(int position)
        {
            int n = 0;
            for (int i = 0; i < position; i++) if (EstObjet(Texte[i])) n++;
            return n;
        }

        internal string ObjetA(int position) { return Objets[ObjetsAvant(position)]; }

        internal Contenu Extraire(int debut, int fin)
        {
            var c = new Contenu();
            c.Texte.Append(Texte.ToString(debut, fin - debut));
            c.Formats.AddRange(Formats.GetRange(debut, fin - debut));
            int k = ObjetsAvant(debut), m = ObjetsAvant(fin) - k;
            c.Objets.AddRange(Objets.GetRange(k, m));
            foreach (var s in Signets)
                if (s.Value[0] >= debut && s.Value[1] <= fin) c.Signets[s.Key] = new[] { s.Value[0] - debut, s.Value[1] - debut };
            return c;
        }

        internal Contenu Copie() { return Extraire(0, Longueur); }

        /// <summary>Puts `insere` in place of the characters from debut to fin; bookmarks around move
        /// with the text, those inside shrink, the inserted ones are added.</summary>
        internal void Remplacer(int debut, int fin, Contenu insere)
        {
            int k = ObjetsAvant(debut), m = ObjetsAvant(fin) - k;
            Objets.RemoveRange(k, m);
            Objets.InsertRange(k, insere.Objets);
            Texte.Remove(debut, fin - debut).Insert(debut, insere.Texte.ToString());
            Formats.RemoveRange(debut, fin - debut);
            Formats.InsertRange(debut, insere.Formats);
            int delta = insere.Longueur - (fin - debut);
            foreach (var s in Signets.Values)
                for (int j = 0; j < 2; j++) s[j] = Decaler(s[j], debut, fin, delta, j == 1);
            foreach (var s in insere.Signets) Signets[s.Key] = new[] { s.Value[0] + debut, s.Value[1] + debut };
        }

        /// <summary>Where position p goes when debut..fin is replaced by a text delta characters longer.</summary>
        internal static int Decaler(int p, int debut, int fin, int delta, bool finDePlage)
        {
            if (p >= fin && (p > debut || finDePlage)) return p + delta;
            if (p > debut) return finDePlage ? fin + delta : debut;
            return p;
        }

        /// <summary>The visible text: no hidden text, a field shows its result, objects are left out;
        /// positions, when given, receives the position in the story of each character shown.</summary>
        internal string TexteVisible(List<int> positions = null)
        {
            var sb = new StringBuilder();
            var pile = new Stack<bool>();
            for (int i = 0; i < Longueur; i++)
            {
                char c = Texte[i];
                if (c == '\u0013') { pile.Push(false); continue; }
                if (c == '\u0014') { if (pile.Count > 0) { pile.Pop(); pile.Push(true); } continue; }
                if (c == '\u0015') { if (pile.Count > 0) pile.Pop(); continue; }
                if (pile.Count > 0 && !pile.Peek()) continue;
                if (Formats[i].Masque || EstObjet(c)) continue;
                positions?.Add(i);
                sb.Append(c == '\a' ? (Formats[i].Special != null ? '\r' : '\t') : c == '\v' || c == '\f' ? '\r' : c);
            }
            return sb.ToString();
        }
    }

    /// <summary>Reads RTF into a Contenu, with the document's header groups, variables and custom
    /// properties; writes them back.</summary>
    internal sealed class Rtf
    {
        internal readonly Contenu Contenu = new Contenu();
        internal string Entete = "";
        internal readonly List<KeyValuePair<string, string>> Variables = new List<KeyValuePair<string, string>>();
        internal readonly List<KeyValuePair<string, string>> Proprietes = new List<KeyValuePair<string, string>>();

        static readonly HashSet<string> MotsCar = new HashSet<string> { "b", "i", "ul", "ulnone", "uld", "uldb", "ulw", "ulth", "uldash", "strike", "striked", "f", "fs", "cf", "cb", "chcbpat", "highlight", "caps", "scaps", "super", "sub", "nosupersub", "up", "dn", "expnd", "expndtw", "kerning", "charscale", "lang", "langfe", "langnp", "langfenp", "cs", "outl", "shad", "embo", "impr", "loch", "hich", "dbch", "af", "afs", "ab", "ai" };
        static readonly HashSet<string> MotsPar = new HashSet<string> { "ql", "qr", "qc", "qj", "li", "ri", "fi", "lin", "rin", "sb", "sa", "sl", "slmult", "keep", "keepn", "s", "tx", "tqr", "tqc", "tqdec", "tldot", "tlhyph", "tlul", "tlth", "tleq", "tb", "intbl", "widctrl", "nowidctl", "outlinelevel", "pagebb", "hyphpar", "faauto", "adjustright", "aspalpha", "aspnum", "itap", "nooverflow", "sbauto", "saauto", "contextualspace", "rtlpar", "ltrpar", "brdrt", "brdrb", "brdrl", "brdrr", "box", "shading", "cbpat", "cfpat", "ls", "ilvl" };
        static readonly HashSet<string> Entetes = new HashSet<string> { "fonttbl", "colortbl", "stylesheet", "listtable", "listoverridetable", "header", "headerl", "headerr", "headerf", "footer", "footerl", "footerr", "footerf", "latentstyles", "pgdsctbl", "rsidtbl", "themedata", "colorschememapping", "defchp", "defpap", "xmlnstbl", "mmathPr", "revtbl" };
        static readonly HashSet<string> Premiers = new HashSet<string> { "rtf", "ansi", "mac", "pc", "pca", "deff", "fromtext", "fromhtml" };
        static readonly HashSet<string> Objets = new HashSet<string> { "pict", "shppict", "object", "shp", "footnote" };

        enum Dest { Corps, Ignore, Brut, Signet, FinSignet, DocVar, Prop }

        sealed class Etat
        {
            internal Dest Dest = Dest.Corps;
            internal List<string> Car = new List<string>();
            internal string Par = "";
            internal bool Masque;
            internal int Uc = 1;
            internal StringBuilder Tampon;   // text of a bookmark name, a variable, a property
            internal Etat Copie() { return new Etat { Dest = Dest, Car = new List<string>(Car), Par = Par, Masque = Masque, Uc = Uc, Tampon = Tampon }; }
        }

        Encoding codage = Encoding.GetEncoding(1252);
        string ligne = "", cadre = "";
        bool texteVu, bordureCellule;
        readonly Stack<int> champs = new Stack<int>();   // depth of each open \field group
        readonly List<string> brutVariable = new List<string>();

        internal static bool EstRtf(string texte) { return texte.StartsWith("{\\rtf"); }

        internal static Rtf Lire(string rtf)
        {
            var r = new Rtf();
            r.Analyser(rtf);
            return r;
        }

        void Analyser(string s)
        {
            var pile = new Stack<Etat>();
            var etat = new Etat();
            int sauter = 0;   // characters of a \u's fallback still to skip
            var entete = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '{')
                {
                    int profondeur = pile.Count;
                    pile.Push(etat);
                    etat = etat.Copie();
                    sauter = 0;
                    if (etat.Dest == Dest.DocVar) etat.Tampon = new StringBuilder();
                    // a destination group kept whole: read it to its closing brace
                    string mot = MotSuivant(s, i + 1);
                    if (etat.Dest == Dest.Corps && (Entetes.Contains(mot) || Objets.Contains(mot) || (mot == "*" && Objets.Contains(MotSuivant(s, i + 3)))))
                    {
                        int fin = FinGroupe(s, i);
                        string brut = s.Substring(i, fin - i + 1);
                        if (Entetes.Contains(mot)) entete.Append(brut);
                        else { Contenu.Ajouter(mot == "footnote" ? '\u0002' : '\u0001', FormatCourant(etat)); Contenu.Objets.Add(brut); }
                        etat = pile.Pop();
                        i = fin;
                    }
                    continue;
                }
                if (c == '}')
                {
                    sauter = 0;
                    Fermer(etat);
                    if (champs.Count > 0 && champs.Peek() == pile.Count) { champs.Pop(); Contenu.Ajouter('\u0015', FormatCourant(etat)); }
                    if (pile.Count > 0) etat = pile.Pop();
                    continue;
                }
                if (c == '\r' || c == '\n') continue;
                if (c != '\\')
                {
                    if (sauter > 0) { sauter--; continue; }
                    Caractere(etat, c);
                    continue;
                }
                // control symbol or word
                if (i + 1 >= s.Length) break;
                char d = s[i + 1];
                if (d == '\'')
                {
                    int code = int.Parse(s.Substring(i + 2, 2), NumberStyles.HexNumber);
                    i += 3;
                    if (sauter > 0) { sauter--; continue; }
                    Caractere(etat, codage.GetString(new[] { (byte)code })[0]);
                    continue;
                }
                if (!char.IsLetter(d))
                {
                    i++;
                    if (sauter > 0) { sauter--; continue; }
                    switch (d)
                    {
                        case '*': if (etat.Dest == Dest.Corps) etat.Dest = DestinationEtoilee(s, i + 1, etat); break;
                        case '~': Caractere(etat, '\u00A0'); break;
                        // The optional hyphen is kept as U+00AD in the story, while Word's
                        // Range.Text gives character 31 for it. The non-breaking hyphen two lines
                        // down does follow Word, as character 30.
                        case '-': Caractere(etat, '\u00AD'); break;
                        case '_': Caractere(etat, '\u001E'); break;
                        case '\\': case '{': case '}': Caractere(etat, d); break;
                        case '\r': case '\n': Caractere(etat, '\r'); break;
                    }
                    continue;
                }
                int j = i + 1;
                while (j < s.Length && char.IsLetter(s[j])) j++;
                string nom = s.Substring(i + 1, j - i - 1);
                int k = j;
                if (k < s.Length && (s[k] == '-' || char.IsDigit(s[k]))) { k++; while (k < s.Length && char.IsDigit(s[k])) k++; }
                string param = s.Substring(j, k - j);
                if (k < s.Length && s[k] == ' ') k++;
                i = k - 1;
                if (nom == "bin") { i += int.Parse(param); continue; }
                if (sauter > 0 && etat.Dest == Dest.Corps) { sauter--; continue; }
                if (nom == "u")
                {
                    int n = int.Parse(param);
                    Caractere(etat, (char)(n < 0 ? n + 65536 : n));
                    sauter = etat.Uc;
                    continue;
                }
                Mot(etat, nom, param, pile.Count, entete);
            }
            Entete = entete.ToString();
        }

        static string MotSuivant(string s, int i)
        {
            if (i >= s.Length || s[i] != '\\') return "";
            if (i + 1 < s.Length && s[i + 1] == '*') return "*";
            int j = i + 1;
            while (j < s.Length && char.IsLetter(s[j])) j++;
            return s.Substring(i + 1, j - i - 1);
        }

        static int FinGroupe(string s, int i)
        {
            int n = 0;
            for (; i < s.Length; i++)
            {
                if (s[i] == '\\') { i++; continue; }
                if (s[i] == '{') n++;
                else if (s[i] == '}' && --n == 0) return i;
            }
            return s.Length - 1;
        }

        Dest DestinationEtoilee(string s, int i, Etat etat)
        {
            string mot = MotSuivant(s, i);
            switch (mot)
            {
                case "fldinst": return Dest.Corps;
                case "bkmkstart": etat.Tampon = new StringBuilder(); return Dest.Signet;
                case "bkmkend": etat.Tampon = new StringBuilder(); return Dest.FinSignet;
                case "docvar": brutVariable.Clear(); return Dest.DocVar;
                case "userprops": brutVariable.Clear(); return Dest.Prop;
                default: return Dest.Ignore;
            }
        }

        Format FormatCourant(Etat e)
        {
            return new Format(string.Concat(e.Car.Select(m => "\\" + m)), e.Par, e.Masque, null);
        }

        void Caractere(Etat etat, char c)
        {
            switch (etat.Dest)
            {
                case Dest.Corps:
                    texteVu = true;
                    Contenu.Ajouter(c, FormatCourant(etat));
                    break;
                case Dest.Signet: case Dest.FinSignet: case Dest.DocVar: case Dest.Prop:
                    if (etat.Tampon != null) etat.Tampon.Append(c);
                    break;
            }
        }

        void Fermer(Etat etat)
        {
            if (etat.Tampon == null) return;
            string nom = etat.Tampon.ToString().Trim();
            if (etat.Dest == Dest.Signet) Contenu.Signets[nom] = new[] { Contenu.Longueur, Contenu.Longueur };
            else if (etat.Dest == Dest.FinSignet) { int[] s; if (Contenu.Signets.TryGetValue(nom, out s)) s[1] = Contenu.Longueur; }
            else if (etat.Dest == Dest.DocVar || etat.Dest == Dest.Prop)
            {
                brutVariable.Add(etat.Tampon.ToString());
                etat.Tampon = null;
                if (etat.Dest == Dest.DocVar && brutVariable.Count == 2) Variables.Add(new KeyValuePair<string, string>(brutVariable[0], brutVariable[1]));
                if (etat.Dest == Dest.Prop && brutVariable.Count == 2) { Proprietes.Add(new KeyValuePair<string, string>(brutVariable[0], brutVariable[1])); brutVariable.Clear(); }
                return;
            }
            etat.Tampon = null;
        }

        void Mot(Etat etat, string nom, string param, int profondeur, StringBuilder entete)
        {
            if (etat.Dest == Dest.DocVar || etat.Dest == Dest.Prop)
            {
                // {\*\docvar {name}{value}}; {\*\userprops {\propname N}\proptype30{\staticval V}}
                if (nom == "propname" || nom == "staticval") etat.Tampon = new StringBuilder();
                return;
            }
            if (etat.Dest != Dest.Corps) return;
            switch (nom)
            {
                case "ansicpg": try { codage = Encoding.GetEncoding(int.Parse(param)); } catch (Exception) { } return;
                case "uc": etat.Uc = int.Parse(param); return;
                case "par": Caractere(etat, '\r'); return;
                case "line": Caractere(etat, '\v'); return;
                case "tab": Caractere(etat, '\t'); return;
                case "page": Caractere(etat, '\f'); return;
                case "sect": texteVu = true; Contenu.Ajouter('\f', new Format("", etat.Par, false, "\\sect")); return;
                case "cell": Caractere(etat, '\a'); return;
                case "row": texteVu = true; Contenu.Ajouter('\a', new Format("", etat.Par, false, ligne == "" ? "\\trowd" : ligne)); return;
                case "emdash": Caractere(etat, '\u2014'); return;
                case "endash": Caractere(etat, '\u2013'); return;
                case "bullet": Caractere(etat, '\u2022'); return;
                case "lquote": Caractere(etat, '\u2018'); return;
                case "rquote": Caractere(etat, '\u2019'); return;
                case "ldblquote": Caractere(etat, '\u201C'); return;
                case "rdblquote": Caractere(etat, '\u201D'); return;
                case "field": champs.Push(profondeur); Contenu.Ajouter('\u0013', FormatCourant(etat)); return;
                case "fldrslt": if (champs.Count > 0) Contenu.Ajouter('\u0014', FormatCourant(etat)); return;
                case "v": etat.Masque = param != "0"; return;
                case "plain": etat.Car.Clear(); etat.Masque = false; return;
                case "pard": etat.Par = ""; bordureCellule = false; return;
                case "trowd": ligne = "\\trowd"; bordureCellule = true; return;
            }
            if (nom.StartsWith("tr") || nom.StartsWith("cl") || nom == "cellx" || (bordureCellule && nom.StartsWith("brdr")))
            {
                if (nom.StartsWith("cl") || nom.StartsWith("tr")) bordureCellule = true;
                ligne += "\\" + nom + param;
                return;
            }
            if (MotsCar.Contains(nom))
            {
                etat.Car.RemoveAll(m => Nom(m) == nom);
                if (param != "0" || nom == "f" || nom == "cf" || nom == "cb" || nom == "highlight" || nom == "s" || nom == "cs" || nom == "up" || nom == "dn") etat.Car.Add(nom + param);
                return;
            }
            if (MotsPar.Contains(nom) || (nom.StartsWith("brdr") && !bordureCellule))
            {
                etat.Par += "\\" + nom + param;
                return;
            }
            if (!texteVu && profondeur == 1 && !Premiers.Contains(nom)) cadre += "\\" + nom + param;
        }

        static string Nom(string mot)
        {
            int n = 0;
            while (n < mot.Length && char.IsLetter(mot[n])) n++;
            return mot.Substring(0, n);
        }

        /// <summary>The formatting of pasted RTF loses the words that point into its own font, colour and
        /// style tables, which the target document does not share.</summary>
        internal void OterReferencesTables()
        {
            var cache = new Dictionary<Format, Format>();
            for (int i = 0; i < Contenu.Formats.Count; i++)
            {
                var f = Contenu.Formats[i];
                Format g;
                if (!cache.TryGetValue(f, out g))
                    cache[f] = g = new Format(OterTables(f.Car), OterTables(f.Par), f.Masque, f.Special);
                Contenu.Formats[i] = g;
            }
        }

        static string OterTables(string mots)
        {
            return System.Text.RegularExpressions.Regex.Replace(mots, @"\\(f|cf|cb|highlight|s|cs|ls|chcbpat|cbpat|cfpat|af)-?\d+", "");
        }

        internal string Cadre { get { return cadre; } }

        // ---- writing ----

        internal static string Ecrire(Contenu contenu, string entete, string cadre, IEnumerable<KeyValuePair<string, string>> variables, IEnumerable<KeyValuePair<string, string>> proprietes)
        {
            var sb = new StringBuilder("{\\rtf1\\ansi\\ansicpg1252\\deff0");
            // As Word, the tables first, then the page layout, and the headers and footers last, on their own line.
            var pages = System.Text.RegularExpressions.Regex.Match(entete ?? "", @"\{\\(header|footer)");
            string enPages = pages.Success ? entete.Substring(pages.Index) : "";
            if (pages.Success) entete = entete.Substring(0, pages.Index);
            sb.Append(string.IsNullOrEmpty(entete) ? "{\\fonttbl{\\f0\\froman Times New Roman;}}" : entete);
            sb.Append(cadre);
            foreach (var v in variables) sb.Append("{\\*\\docvar {" + Echapper(v.Key) + "}{" + Echapper(v.Value) + "}}");
            if (proprietes.Any())
            {
                sb.Append("{\\*\\userprops ");
                // Every custom property is written as \proptype30, a text property, whatever its
                // value. Word writes the property's own type code, such as 3 for an integer, 11
                // for a yes/no value or 64 for a date. Reading back ignores \proptype too, so each
                // value comes back as a string.
                foreach (var p in proprietes) sb.Append("{\\propname " + Echapper(p.Key) + "}\\proptype30{\\staticval " + Echapper(p.Value) + "}");
                sb.Append("}");
            }
            sb.Append("\n" + enPages);
            EcrireCorps(sb, contenu);
            sb.Append("}");
            return sb.ToString();
        }

        static void EcrireCorps(StringBuilder sb, Contenu c)
        {
            Format run = null;
            string par = null;
            bool dansLigne = false;
            var champs = new Stack<bool>();   // whether the field's result part was opened
            int objet = 0;
            Action fermer = () => { if (run != null) { sb.Append('}'); run = null; } };
            var debuts = c.Signets.GroupBy(s => s.Value[0]).ToDictionary(g => g.Key, g => g.Select(s => s.Key).ToList());
            var fins = c.Signets.GroupBy(s => s.Value[1]).ToDictionary(g => g.Key, g => g.Select(s => s.Key).ToList());
            for (int i = 0; i <= c.Longueur; i++)
            {
                List<string> noms;
                if (fins.TryGetValue(i, out noms)) foreach (var n in noms) if (c.Signets[n][0] < i) sb.Append("{\\*\\bkmkend " + n + "}");
                if (debuts.TryGetValue(i, out noms)) foreach (var n in noms) { sb.Append("{\\*\\bkmkstart " + n + "}"); if (c.Signets[n][1] == i) sb.Append("{\\*\\bkmkend " + n + "}"); }
                if (i == c.Longueur) break;
                char ch = c.Texte[i];
                Format f = c.Formats[i];
                bool debutParagraphe = i == 0 || "\r\a\f".IndexOf(c.Texte[i - 1]) >= 0;
                if (debutParagraphe && (f.Par != par || (f.Par.Contains("\\intbl") && !dansLigne)))
                {
                    fermer();
                    if (f.Par.Contains("\\intbl") && !dansLigne)
                    {
                        for (int j = i; j < c.Longueur; j++)
                            if (c.Texte[j] == '\a' && c.Formats[j].Special != null) { sb.Append(c.Formats[j].Special + " "); break; }
                        dansLigne = true;
                    }
                    sb.Append("\\pard\\plain" + f.Par + " ");
                    par = f.Par;
                }
                switch (ch)
                {
                    case '\u0013': fermer(); sb.Append("{\\field{\\*\\fldinst "); champs.Push(false); continue;
                    case '\u0014': fermer(); if (champs.Count > 0) { champs.Pop(); champs.Push(true); } sb.Append("}{\\fldrslt "); continue;
                    case '\u0015': fermer(); sb.Append(champs.Count > 0 && !champs.Pop() ? "}{\\fldrslt }}" : "}}"); continue;
                    case '\u0001': case '\u0002':
                        fermer();
                        if (ch == '\u0002') sb.Append("{\\super\\chftn}");
                        sb.Append(c.Objets[objet++]);
                        continue;
                }
                if (ch == '\a' && f.Special != null) { fermer(); sb.Append("\\row\n"); dansLigne = false; par = null; continue; }
                if (ch == '\f' && f.Special == "\\sect") { fermer(); sb.Append("\\sect\n"); continue; }
                if (run == null || run.Car != f.Car || run.Masque != f.Masque)
                {
                    fermer();
                    string mots = f.Car + (f.Masque ? "\\v" : "");
                    sb.Append("{" + mots + (mots == "" ? "" : " "));
                    run = f;
                }
                switch (ch)
                {
                    case '\r': sb.Append("\\par\n"); break;
                    case '\t': sb.Append("\\tab "); break;
                    case '\v': sb.Append("\\line "); break;
                    case '\a': sb.Append("\\cell "); break;
                    case '\f': sb.Append("\\page "); break;
                    case '\u00A0': sb.Append("\\~"); break;
                    case '\u00AD': sb.Append("\\-"); break;
                    case '\u001E': sb.Append("\\_"); break;
                    default: sb.Append(Echapper(ch.ToString())); break;
                }
            }
            fermer();
            while (champs.Count > 0) sb.Append(champs.Pop() ? "}}" : "}{\\fldrslt }}");
        }

        static readonly Encoding Cp1252 = Encoding.GetEncoding(1252, EncoderFallback.ExceptionFallback, DecoderFallback.ReplacementFallback);

        internal static string Echapper(string s)
        {
            var sb = new StringBuilder();
            foreach (char ch in s)
            {
                if (ch == '\\' || ch == '{' || ch == '}') sb.Append('\\').Append(ch);
                else if (ch < 128) sb.Append(ch);
                else
                {
                    byte[] b = null;
                    try { b = Cp1252.GetBytes(ch.ToString()); } catch (EncoderFallbackException) { }
                    if (b != null && b.Length == 1) sb.Append("\\'" + b[0].ToString("x2"));
                    else sb.Append("\\u" + (short)ch + "?");
                }
            }
            return sb.ToString();
        }

        /// <summary>The names of the document's styles, by number, from its style sheet.</summary>
        internal static Dictionary<int, string> Styles(string entete)
        {
            var styles = new Dictionary<int, string>();
            int i = entete.IndexOf("{\\stylesheet", StringComparison.Ordinal);
            if (i < 0) return styles;
            int fin = FinGroupe(entete, i);
            int p = i + 1;
            while (true)
            {
                int debut = entete.IndexOf('{', p);
                if (debut < 0 || debut > fin) break;
                int f = FinGroupe(entete, debut);
                string style = entete.Substring(debut, f - debut + 1);
                var m = System.Text.RegularExpressions.Regex.Match(style, @"^\{(?:\\\*)?\\(s|cs|ds|ts)(\d+)");
                int numero = m.Success ? int.Parse(m.Groups[2].Value) : 0;
                string sansGroupes = System.Text.RegularExpressions.Regex.Replace(style.Substring(1, style.Length - 2), @"\{[^{}]*\}", "");
                string nom = System.Text.RegularExpressions.Regex.Replace(sansGroupes, @"\\[a-z]+-?\d* ?|\\\*", "").Trim().TrimEnd(';').Trim();
                if ((!m.Success || m.Groups[1].Value == "s") && !styles.ContainsKey(numero)) styles[numero] = nom;
                p = f + 1;
            }
            return styles;
        }

        internal static int NumeroStyle(string par)
        {
            var m = System.Text.RegularExpressions.Regex.Match(par, @"\\s(\d+)");
            return m.Success ? int.Parse(m.Groups[1].Value) : 0;
        }
    }
}
