// Stand-in for the portal's file server (Asp.AccesAsp.PutFile): PUT /fichiers/<zone>/<path> stores
// the body as <folder>/<zone>/<path> (folder: .run/server/fichiers).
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
            if (segments.Length < 2 || segments.Any(s => s == ".." || s.IndexOfAny(new[] { '/', '\\' }) >= 0))
            {
                Reply(context, 400, "chemin refusé");
                return;
            }
            string fichier = Path.Combine(Folder, Path.Combine(segments));
            if (context.Request.HttpMethod != "PUT" && context.Request.HttpMethod != "POST")
            {
                Reply(context, 405, "PUT seulement");
                return;
            }
            Directory.CreateDirectory(Path.GetDirectoryName(fichier));
            using (FileStream sortie = File.Create(fichier))
                context.Request.InputStream.CopyTo(sortie);
            Reply(context, 200, "");
        }
    }
}
