// Stand-in for the portal's REST service of the office's own files
// (Authentic.Portail.Services.Rest.FichierClientService), folder .run/server/rest_fichierClient:
//   GET /rest/fichierClient/<type>            the names of <type>/*, as a JSON array, sorted
//   GET|PUT|DELETE /rest/fichierClient/<type>/<name>   the file <type>/<name>; 404 with a message
//   when it is absent
using System.IO;
using System.Linq;
using System.Net;
using Newtonsoft.Json.Linq;

namespace Server
{
    public class PortailFichiersClient : Service
    {
        public override string Prefix { get { return "/rest/fichierClient/"; } }

        public override void Handle(HttpListenerContext context)
        {
            string[] segments = PortailActes.Segments(context, Prefix);
            if (segments.Length == 1 && context.Request.HttpMethod == "GET")
            {
                string dossier = Path.Combine(Folder, segments[0]);
                var noms = Directory.Exists(dossier) ? Directory.GetFiles(dossier).Select(Path.GetFileName).OrderBy(n => n) : Enumerable.Empty<string>();
                Reply(context, 200, new JArray(noms).ToString(), "application/json; charset=utf-8");
                return;
            }
            if (segments.Length != 2) { Reply(context, 404, ""); return; }
            string fichier = Path.Combine(Folder, segments[0], segments[1]);
            if (context.Request.HttpMethod != "DELETE") PortailActes.FichierRangé(context, fichier);
            else if (!File.Exists(fichier)) Reply(context, 404, "Le fichier " + segments[1] + " n'existe pas.");
            else { File.Delete(fichier); Reply(context, 200, ""); }
        }
    }
}
