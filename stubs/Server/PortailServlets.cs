// Stand-in for the portal servlets AppMail calls (folder: .run/server/servlet):
//   .../CdmMail?jeveu=RECHERCHE | CLIENTTODOSSIERS | DOSSIERTOACTES | GETREPERTOIRE | AJO
//   .../CdmPiecesJointes?jeveu=GETREPERTOIREPJ | AJOPJMAILS
// Form data in ISO-8859-1, answers in the XML the module parses (<reponseAuthentic>). Its data,
// UTF-8 text, "|" between fields, "#" lines skipped:
//   clients.txt   id|persPhysique or persMorale|nom|prénom
//   dossiers.txt  id|numéro|libellé|id client,id client...
//   actes.txt     id|id dossier|sous-dossier|libellé
// Registrations are appended, one a line (KEY=value, tab between), to mails.txt (AJO) and
// piecesjointes.txt (AJOPJMAILS); a name already registered in a folder is refused (empty Erreur).
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

namespace Server
{
    public class PortailServlets : Service
    {
        static readonly Encoding Latin1 = Encoding.GetEncoding(28591);
        static readonly object Verrou = new object();

        public override string Prefix { get { return "/servlet/"; } }

        public override void Handle(HttpListenerContext context)
        {
            string servlet = context.Request.Url.AbsolutePath.Substring(context.Request.Url.AbsolutePath.LastIndexOf('.') + 1);
            string jeveu = context.Request.QueryString["jeveu"];
            NameValueCollection form = HttpUtility.ParseQueryString(ReadBody(context.Request, Latin1), Latin1);
            string serveur = context.Request.Url.GetLeftPart(UriPartial.Authority);
            string reponse;
            lock (Verrou)
            {
                switch (servlet + "/" + jeveu)
                {
                    case "CdmMail/RECHERCHE": reponse = Recherche(form); break;
                    case "CdmMail/CLIENTTODOSSIERS": reponse = Dossiers(d => d[3].Split(',').Contains(Id(form["NOCLIENT"]))); break;
                    case "CdmMail/DOSSIERTOACTES":
                        reponse = string.Concat(Lire("actes.txt").Where(a => a[1] == Id(form["NODOSSIER"]))
                            .Select(a => Element("Acte", "idActe", a[0] + "|" + a[2], "libActe", a[3])));
                        break;
                    case "CdmMail/GETREPERTOIRE": reponse = Repertoire(form, serveur, "Mails", "mails.txt", "MAILREP", "MAILMES"); break;
                    case "CdmPiecesJointes/GETREPERTOIREPJ": reponse = Repertoire(form, serveur, "PiecesJointes", "piecesjointes.txt", "PJREP", "PJMES"); break;
                    case "CdmMail/AJO": reponse = Enregistrer(form, "mails.txt"); break;
                    case "CdmPiecesJointes/AJOPJMAILS": reponse = Enregistrer(form, "piecesjointes.txt"); break;
                    default: Reply(context, 404, ""); return;
                }
            }
            Reply(context, 200, "<?xml version=\"1.0\" encoding=\"UTF-8\"?><reponseAuthentic>" + reponse + "</reponseAuthentic>", "text/xml; charset=utf-8");
        }

        /// <summary>A case number or label gives cases, else a name gives clients ("*" matches anything;
        /// each criterion matches the start, letter case aside).</summary>
        string Recherche(NameValueCollection form)
        {
            string numero = (form["NDOSS1"] + form["NDOSS2"] + form["NDOSS3"]).Replace(" ", "");
            if (numero != "" || !string.IsNullOrEmpty(form["LIBDOS"]))
                return Dossiers(d => Commence(d[1], numero) && Commence(d[2], form["LIBDOS"]));
            if (string.IsNullOrEmpty(form["NOM"]) && string.IsNullOrEmpty(form["PRENOM"])) return "";
            return string.Concat(Lire("clients.txt").Where(c => Commence(c[2], form["NOM"]) && Commence(c[3], form["PRENOM"]))
                .Select(c => Element("Client", "idClient", c[0] + "|" + c[1], "libClient", (c[2] + " " + c[3]).Trim())));
        }

        string Dossiers(Func<string[], bool> filtre)
        {
            return string.Concat(Lire("dossiers.txt").Where(filtre)
                .Select(d => Element("Dossier", "idDossier", d[0], "libDossier", d[1] + " " + d[2])));
        }

        /// <summary>The folder of the case (and deed) or of the client, as a URL of this server.</summary>
        string Repertoire(NameValueCollection form, string serveur, string sousDossier, string registre, string cleRep, string cleNom)
        {
            string chemin;
            if (!string.IsNullOrEmpty(form["MAILNUMDOS"]))
                chemin = "Dossiers/" + form["MAILNUMDOS"] + "/" + (string.IsNullOrEmpty(form["MAILNUMSOUSDOS"]) ? "" : form["MAILNUMSOUSDOS"] + "/");
            else if (!string.IsNullOrEmpty(form["MAILNUMPPH"]))
                chemin = "Clients/PPH" + form["MAILNUMPPH"] + "/";
            else if (!string.IsNullOrEmpty(form["MAILNUMPMO"]))
                chemin = "Clients/PMO" + form["MAILNUMPMO"] + "/";
            else
                return "<Erreur>Ni dossier ni client</Erreur>";
            string repertoire = serveur + "/Pelvimex/" + chemin + sousDossier + "/";
            if (Registre(registre).Any(r => r.Get(cleRep) == repertoire && r.Get(cleNom) == form["NOMFIC"]))
                return "<Erreur/>";
            return "<Repertoire><libRepertoire>" + SecurityElement.Escape(repertoire) + "</libRepertoire></Repertoire>";
        }

        string Enregistrer(NameValueCollection form, string registre)
        {
            File.AppendAllText(Path.Combine(Folder, registre),
                string.Join("\t", form.AllKeys.Where(k => k != null).Select(k => k + "=" + form[k].Replace("\t", " "))) + "\n", Encoding.UTF8);
            return "";
        }

        IEnumerable<NameValueCollection> Registre(string registre)
        {
            string fichier = Path.Combine(Folder, registre);
            if (!File.Exists(fichier)) yield break;
            foreach (string ligne in File.ReadAllLines(fichier, Encoding.UTF8))
            {
                var r = new NameValueCollection();
                foreach (string champ in ligne.Split('\t'))
                {
                    int p = champ.IndexOf('=');
                    if (p > 0) r[champ.Substring(0, p)] = champ.Substring(p + 1);
                }
                yield return r;
            }
        }

        IEnumerable<string[]> Lire(string nom)
        {
            string fichier = Path.Combine(Folder, nom);
            if (!File.Exists(fichier)) return Enumerable.Empty<string[]>();
            return File.ReadAllLines(fichier, Encoding.UTF8).Where(l => l.Trim() != "" && !l.StartsWith("#"))
                .Select(l => l.Split('|').Select(c => c.Trim()).Concat(Enumerable.Repeat("", 4)).ToArray()).ToList();
        }

        static string Id(string valeur) { return (valeur ?? "").Split('|')[0]; }

        static bool Commence(string texte, string critere)
        {
            if (string.IsNullOrEmpty(critere)) return true;
            return Regex.IsMatch(texte, "^" + Regex.Escape(critere).Replace("\\*", ".*"), RegexOptions.IgnoreCase);
        }

        static string Element(string nom, string cleId, string id, string cleLib, string lib)
        {
            return "<" + nom + "><" + cleId + ">" + SecurityElement.Escape(id) + "</" + cleId + "><" + cleLib + ">"
                + SecurityElement.Escape(lib) + "</" + cleLib + "></" + nom + ">";
        }
    }
}
