// Stand-in for the portal's REST history service (Authentic.Portail.Services.Rest.HistorisationService),
// folder .run/server/rest_historisation. Data (UTF-8, "|" between fields, "#" lines skipped):
//   versions.txt  type|current version   (type BIBLE: the legal material the deeds are drafted in)
//   actes.txt     deed number|version    (a deed not listed is in the current version)
//   GET /rest/historisation/version/<type>   {version, aJour: true}; 404 when the type is not listed
//   GET /rest/historisation/acte/<number>    {version, aJour: version is the current BIBLE version}
//   PUT /rest/historisation/acte/<number>    body: the version ("" = the current one), written to
//       actes.txt; answers as GET
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json.Linq;

namespace Server
{
    public class PortailHistorisation : Service
    {
        static readonly object Verrou = new object();

        public override string Prefix { get { return "/rest/historisation/"; } }

        public override void Handle(HttpListenerContext context)
        {
            string[] segments = PortailActes.Segments(context, Prefix);
            if (segments.Length != 2) { Reply(context, 404, ""); return; }
            string version;
            bool aJour = true;
            lock (Verrou)
            {
                if (segments[0] == "version")
                {
                    version = Courante(segments[1]);
                    if (version == null) { Reply(context, 404, "Type de version inconnu : " + segments[1]); return; }
                }
                else if (segments[0] == "acte")
                {
                    string courante = Courante("BIBLE") ?? "";
                    var actes = PortailActes.Lignes(Folder, "actes.txt").ToList();
                    if (context.Request.HttpMethod == "PUT")
                    {
                        version = ReadBody(context.Request, Encoding.UTF8).Trim();
                        if (version == "") version = courante;
                        actes.RemoveAll(a => a[0] == segments[1]);
                        actes.Add(new[] { segments[1], version });
                        File.WriteAllLines(Path.Combine(Folder, "actes.txt"), actes.Select(a => a[0] + "|" + a[1]), new UTF8Encoding(false));
                    }
                    else version = actes.Where(a => a[0] == segments[1]).Select(a => a[1]).FirstOrDefault() ?? courante;
                    aJour = version == courante;
                }
                else { Reply(context, 404, ""); return; }
            }
            Reply(context, 200, new JObject { ["version"] = version, ["aJour"] = aJour }.ToString(), "application/json; charset=utf-8");
        }

        string Courante(string type)
        {
            return PortailActes.Lignes(Folder, "versions.txt").Where(v => v[0] == type).Select(v => v[1]).FirstOrDefault();
        }
    }
}
