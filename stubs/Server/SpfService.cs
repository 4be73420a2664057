// Stand-in for the DGFiP SPF service (setting UrlSpfDgfip), on /spf/:
//   POST demandeInformationsSPF {"horodatageDemande": "..."}: the request is kept in demandes/ and
//   the answer is the JSON the folder holds in informationsSPF.json (404 with the service's error
//   body when there is none). A file "indisponible" in the folder makes it answer 503 with the
//   file's text.
using System;
using System.IO;
using System.Net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Server
{
    public class SpfService : Service
    {
        public override string Prefix => "/spf/";

        public override void Handle(HttpListenerContext context)
        {
            string chemin = context.Request.Url.AbsolutePath.Substring(Prefix.Length).TrimEnd('/');
            if (chemin != "demandeInformationsSPF" || context.Request.HttpMethod != "POST")
            {
                Erreur(context, 404, "Service inconnu : " + chemin);
                return;
            }
            string indisponible = Path.Combine(Folder, "indisponible");
            if (File.Exists(indisponible))
            {
                Reply(context, 503, File.ReadAllText(indisponible));
                return;
            }
            string corps = ReadBody(context.Request);
            string horodatage = (string)JObject.Parse(corps)["horodatageDemande"];
            if (string.IsNullOrEmpty(horodatage))
            {
                Erreur(context, 400, "horodatageDemande obligatoire");
                return;
            }
            Directory.CreateDirectory(Path.Combine(Folder, "demandes"));
            File.WriteAllText(Path.Combine(Folder, "demandes", DateTime.Now.ToString("yyyyMMddHHmmssfff") + "_" + Guid.NewGuid().ToString("N") + ".json"), corps);
            string informations = Path.Combine(Folder, "informationsSPF.json");
            if (!File.Exists(informations)) Erreur(context, 404, "Aucune information SPF");
            else Reply(context, 200, File.ReadAllText(informations), "application/json; charset=utf-8");
        }

        static void Erreur(HttpListenerContext context, int statut, string message) =>
            Reply(context, statut, "{\"code\": " + statut + ", \"message\": " + JsonConvert.ToString(message) + "}", "application/json; charset=utf-8");
    }
}
