// Stand-in for the portal's REST case service (Authentic.Portail.Services.Rest.DossierService), folder
// .run/server/rest_dossier:
//   GET /rest/dossier/<id>   the case, as JSON {id, container, repertoire}, from dossiers.txt (UTF-8,
//       "#" lines skipped): id|container|folder of the case in its container; 404 when unknown
using System.Linq;
using System.Net;
using Newtonsoft.Json.Linq;

namespace Server
{
    public class PortailDossiers : Service
    {
        public override string Prefix { get { return "/rest/dossier/"; } }

        public override void Handle(HttpListenerContext context)
        {
            string[] segments = PortailActes.Segments(context, Prefix);
            string[] dossier = segments.Length != 1 ? null : PortailActes.Lignes(Folder, "dossiers.txt").FirstOrDefault(d => d[0] == segments[0]);
            if (dossier == null) { Reply(context, 404, "Dossier inconnu"); return; }
            var json = new JObject { ["id"] = long.Parse(dossier[0]), ["container"] = dossier[1], ["repertoire"] = dossier[2] };
            Reply(context, 200, json.ToString(), "application/json; charset=utf-8");
        }
    }
}
