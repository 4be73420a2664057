// Stand-in for the portal's file server (Asp.AccesAsp): <folder>/<zone>/<path> is the file <path> of
// the zone (folder: .run/server/fichiers), the zone being the name AccesAsp gives it.
//   PUT (or POST) /fichiers/<zone>/<path>   stores the body
//   GET    /fichiers/<zone>/<path>[?version=V]  the file (404 when absent); with a version other than
//          "" or LAST, the copy kept for that version in <folder>/histo/<V>/<zone>/<path> when there is
//          one (the file was changed since), else the file itself
//   DELETE /fichiers/<zone>/<path>           deletes it (404 when absent)
//   MOVE   /fichiers/<zone>/<path>?nouveauNom=N  renames it to N in its folder (404 when absent,
//          409 when N is taken)
using System;
using System.IO;
using System.Linq;
using System.Net;

namespace Server
{
    public class PortailFichiers : Service
    {
        public override string Prefix { get { return "/fichiers/"; } }

        public override void Handle(HttpListenerContext context)
        {
            string[] segments = context.Request.Url.AbsolutePath.Substring(Prefix.Length).Split('/')
                .Where(s => s != "").Select(Uri.UnescapeDataString).ToArray();
            string nouveauNom = context.Request.QueryString["nouveauNom"];
            if (segments.Length < 2 || segments.Concat(new[] { nouveauNom ?? "x" }).Any(s => s == "" || s == ".." || s.IndexOfAny(new[] { '/', '\\' }) >= 0))
            {
                Reply(context, 400, "chemin refusé");
                return;
            }
            string fichier = Path.Combine(Folder, Path.Combine(segments));
            switch (context.Request.HttpMethod)
            {
                case "PUT":
                case "POST":
                    Directory.CreateDirectory(Path.GetDirectoryName(fichier));
                    using (FileStream sortie = File.Create(fichier))
                        context.Request.InputStream.CopyTo(sortie);
                    Reply(context, 200, "");
                    return;
                case "GET":
                    string version = context.Request.QueryString["version"] ?? "";
                    string archive = Path.Combine(Folder, "histo", version, Path.Combine(segments));
                    if (version != "" && version != "LAST" && version.IndexOfAny(new[] { '/', '\\' }) < 0 && version != ".." && File.Exists(archive))
                        fichier = archive;
                    if (!File.Exists(fichier)) break;
                    Reply(context, 200, File.ReadAllBytes(fichier), "application/octet-stream");
                    return;
                case "DELETE":
                    if (!File.Exists(fichier)) break;
                    File.Delete(fichier);
                    Reply(context, 200, "");
                    return;
                case "MOVE":
                    if (!File.Exists(fichier) || nouveauNom == null) break;
                    string cible = Path.Combine(Path.GetDirectoryName(fichier), nouveauNom);
                    if (File.Exists(cible)) { Reply(context, 409, "existe déjà : " + nouveauNom); return; }
                    File.Move(fichier, cible);
                    Reply(context, 200, "");
                    return;
                default:
                    Reply(context, 405, "PUT, GET, DELETE ou MOVE");
                    return;
            }
            Reply(context, 404, "absent : " + string.Join("/", segments));
        }
    }
}
