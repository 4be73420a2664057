// Stand-in for the portal's REST deed service (Authentic.Portail.Services.Rest.ActeService), folder
// .run/server/rest_acte:
//   GET /rest/acte/<id>         the deed, as JSON {id, dossierId, sousDossier, dateSignature}, from
//       actes.txt (UTF-8, "#" lines skipped): id|dossier id|sub-folder|signature date (yyyy-MM-dd, empty
//       while unsigned)
//   GET /rest/acte/document/<id>/<version>   the deed's document in that version: document/<id>/<version>
//   GET|PUT /rest/acte/<note|piecejointe|mail|element>/<id>   the file the portal keeps: <kind>/<id>
// A missing deed or file answers 404 with a message.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json.Linq;

namespace Server
{
    public class PortailActes : Service
    {
        static readonly string[] Genres = { "document", "note", "piecejointe", "mail", "element" };

        public override string Prefix { get { return "/rest/acte/"; } }

        public override void Handle(HttpListenerContext context)
        {
            string[] segments = Segments(context, Prefix);
            if (segments.Length == 1 && context.Request.HttpMethod == "GET")
            {
                string[] acte = Lignes(Folder, "actes.txt").FirstOrDefault(a => a[0] == segments[0]);
                if (acte == null) { Reply(context, 404, "Acte " + segments[0] + " inconnu"); return; }
                var json = new JObject { ["id"] = acte[0], ["dossierId"] = long.Parse(acte[1]), ["sousDossier"] = acte[2],
                    ["dateSignature"] = acte[3] == "" ? null : acte[3] };
                Reply(context, 200, json.ToString(), "application/json; charset=utf-8");
                return;
            }
            if (segments.Length < 2 || !Genres.Contains(segments[0]) || (segments[0] == "document") != (segments.Length == 3) || segments.Length > 3)
            {
                Reply(context, 404, "");
                return;
            }
            FichierRangé(context, Path.Combine(Folder, Path.Combine(segments)));
        }

        /// <summary>GET answers the file (404 when absent), PUT stores the body.</summary>
        internal static void FichierRangé(HttpListenerContext context, string fichier)
        {
            if (context.Request.HttpMethod == "PUT")
            {
                Directory.CreateDirectory(Path.GetDirectoryName(fichier));
                using (FileStream sortie = File.Create(fichier))
                    context.Request.InputStream.CopyTo(sortie);
                Reply(context, 200, "");
            }
            else if (context.Request.HttpMethod != "GET") Reply(context, 405, "GET ou PUT");
            else if (File.Exists(fichier)) Reply(context, 200, File.ReadAllBytes(fichier), "application/octet-stream");
            else Reply(context, 404, "Fichier " + Path.GetFileName(fichier) + " introuvable");
        }

        /// <summary>The path's segments after the prefix, unescaped; a segment that would leave the folder answers 400.</summary>
        internal static string[] Segments(HttpListenerContext context, string prefix)
        {
            string[] segments = context.Request.Url.AbsolutePath.Substring(prefix.Length).Split('/')
                .Where(s => s != "").Select(Uri.UnescapeDataString).ToArray();
            return segments.Any(s => s == ".." || s.IndexOfAny(new[] { '/', '\\' }) >= 0) ? new string[0] : segments;
        }

        /// <summary>The "|" separated lines of a UTF-8 data file ("#" and blank lines skipped), padded to 4 fields.</summary>
        internal static string[][] Lignes(string dossier, string nom)
        {
            string fichier = Path.Combine(dossier, nom);
            if (!File.Exists(fichier)) return new string[0][];
            return File.ReadAllLines(fichier, Encoding.UTF8).Where(l => l.Trim() != "" && !l.StartsWith("#"))
                .Select(l => l.Split('|').Select(c => c.Trim()).Concat(Enumerable.Repeat("", 4)).ToArray()).ToArray();
        }
    }
}
