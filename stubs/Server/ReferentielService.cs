// Stand-in for the servers of the DGFiP reference lists (setting TeleacteReferentielDGFIP) and of
// the SAFER reference files (setting UrlReferentielSafer), on /referentiel/: a GET serves the file
// found at that path under the folder (dgfip/..., safer/...), 404 when there is none.
using System;
using System.IO;
using System.Net;

namespace Server
{
    public class ReferentielService : Service
    {
        public override string Prefix => "/referentiel/";

        public override void Handle(HttpListenerContext context)
        {
            string relatif = Uri.UnescapeDataString(context.Request.Url.AbsolutePath.Substring(Prefix.Length));
            string fichier = Path.GetFullPath(Path.Combine(Folder, relatif));
            if (context.Request.HttpMethod != "GET" || !fichier.StartsWith(Folder + Path.DirectorySeparatorChar) || !File.Exists(fichier))
            {
                Reply(context, 404, "Fichier introuvable : " + relatif);
                return;
            }
            string type = Path.GetExtension(fichier).ToLowerInvariant() == ".xml" ? "text/xml; charset=utf-8" : "application/octet-stream";
            Reply(context, 200, File.ReadAllBytes(fichier), type);
        }
    }
}
