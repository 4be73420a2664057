// Stand-in for the Planete / Tele@ctes REST service: the messaging platform between the notary
// office's deed software (the "lcl", or LRA) and the land registry, on /teleactes/:
//   rest/...     the authenticated service (settings TeleacteRestServeur + TeleacteRestUrl),
//   anonyme/...  the anonymous one (TeleacteRestAnonymeServeur + TeleacteAnonymeRestUrl).
// Its state is its folder:
//   conversations/<conv>/            one per conversation id handed out; "liberee" once released
//   messages/<msg>/message.json      a sent message: its params, attachment list and state
//   messages/<msg>/pjs/<code>        its parts, as received
//   lra/<projet>                     the LRA a project was handed to by changeLRA
//   maintenance                      present: the authenticated service answers its error 270
//                                    (message: the file's text, or "Planete en maintenance")
//   indisponible                     present: the gateway answers 502
// Errors are the service's body {"code": n, "message": "..."}.
// The stand-in does not know which project a message type belongs to: changeLRA hands every
// message of the old LRA to the new one.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Cryptography;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Server
{
    public class TeleactesService : Service
    {
        public override string Prefix => "/teleactes/";

        static readonly object verrou = new object();

        public override void Handle(HttpListenerContext context)
        {
            string chemin = context.Request.Url.AbsolutePath.Substring(Prefix.Length).TrimEnd('/');
            if (File.Exists(Path.Combine(Folder, "indisponible")))
            {
                Erreur(context, 502, 502, "Planete indisponible");
                return;
            }
            string maintenance = Path.Combine(Folder, "maintenance");
            if (chemin.StartsWith("rest/") && File.Exists(maintenance))
            {
                string texte = File.ReadAllText(maintenance).Trim();
                Erreur(context, 200, 270, texte.Length > 0 ? texte : "Planete en maintenance");
                return;
            }
            lock (verrou)
            {
                switch (chemin)
                {
                    case "rest/conversations": NouvelleConversation(context); break;
                    case "rest/messages/send": Envoi(context); break;
                    case "rest/messages/get": Lecture(context); break;
                    case "rest/messages/attachment": PieceJointe(context); break;
                    case "rest/messages/commit": Commit(context); break;
                    case "rest/messages/changeLRA": ChangeLra(context); break;
                    case "rest/messages/release-conversation": Liberation(context); break;
                    case "anonyme/nombre": Nombre(context); break;
                    default: Erreur(context, 404, 404, "Service inconnu : " + chemin); break;
                }
            }
        }

        void NouvelleConversation(HttpListenerContext context)
        {
            string conv = Guid.NewGuid().ToString("N");
            Directory.CreateDirectory(Conversation(conv));
            Json(context, 200, new JObject { ["conv"] = conv });
        }

        // Multipart: the "params" field (msg, balDest, dmg, lcl, conv) and one file field per part.
        void Envoi(HttpListenerContext context)
        {
            var corps = new MemoryStream();
            context.Request.InputStream.CopyTo(corps);
            corps.Position = 0;
            var contenu = new StreamContent(corps);
            contenu.Headers.ContentType = MediaTypeHeaderValue.Parse(context.Request.ContentType);
            List<HttpContent> champs = contenu.ReadAsMultipartAsync().Result.Contents.ToList();

            HttpContent champParams = champs.FirstOrDefault(c => c.Headers.ContentDisposition.FileName == null && Nom(c) == "params");
            if (champParams == null) { Erreur(context, 400, 400, "Champ params absent"); return; }
            JObject p = JObject.Parse(champParams.ReadAsStringAsync().Result);
            string conv = (string)p["conv"];
            if (string.IsNullOrEmpty(conv) || !Directory.Exists(Conversation(conv)))
            {
                Erreur(context, 404, 404, "Conversation inconnue : " + conv);
                return;
            }
            string msg = (string)p["msg"];
            if (string.IsNullOrEmpty(msg)) msg = Guid.NewGuid().ToString("N");
            string dossier = DossierMessage(msg);
            if (dossier == null || Directory.Exists(dossier)) { Erreur(context, 409, 409, "Message déjà envoyé : " + msg); return; }

            Directory.CreateDirectory(Path.Combine(dossier, "pjs"));
            var pjs = new JArray();
            foreach (HttpContent champ in champs.Where(c => c.Headers.ContentDisposition.FileName != null))
            {
                string code = Path.GetFileName(Nom(champ));
                byte[] octets = champ.ReadAsByteArrayAsync().Result;
                File.WriteAllBytes(Path.Combine(dossier, "pjs", code), octets);
                string hash;
                using (var sha = SHA256.Create())
                    hash = string.Concat(sha.ComputeHash(octets).Select(b => b.ToString("x2")));
                pjs.Add(new JObject
                {
                    ["code"] = code,
                    ["type"] = champ.Headers.ContentType?.MediaType ?? "application/octet-stream",
                    ["hash"] = hash,
                    ["hashType"] = "SHA-256",
                    ["size"] = octets.Length.ToString()
                });
            }
            var message = new JObject
            {
                ["msg"] = msg,
                ["balDest"] = p["balDest"],
                ["dmg"] = p["dmg"],
                ["lcl"] = p["lcl"],
                ["conv"] = conv,
                ["metadata"] = new JObject { ["dateEnvoi"] = DateTime.Now.ToString("o") },
                ["pjs"] = pjs,
                ["etat"] = "attente"
            };
            Enregistrer(message);
            Json(context, 200, new JObject { ["msg"] = msg });
        }

        // The oldest message waiting for this LRA among the given types; 204 when there is none.
        void Lecture(HttpListenerContext context)
        {
            JObject q = JObject.Parse(ReadBody(context.Request));
            JObject message = EnAttente((string)q["lcl"], Types(q)).FirstOrDefault();
            if (message == null) Reply(context, 204, "");
            else Json(context, 200, message);
        }

        void PieceJointe(HttpListenerContext context)
        {
            JObject q = JObject.Parse(ReadBody(context.Request));
            JObject message = Message((string)q["msg"], (string)q["lcl"]);
            JObject pj = message == null ? null
                : message["pjs"].Children<JObject>().FirstOrDefault(j => (string)j["code"] == (string)q["pj"]);
            if (message == null) Erreur(context, 404, 404, "Message inconnu : " + q["msg"]);
            else if (pj == null) Erreur(context, 404, 404, "Pièce jointe inconnue : " + q["pj"]);
            else Reply(context, 200, File.ReadAllBytes(Path.Combine(DossierMessage((string)q["msg"]), "pjs", (string)pj["code"])), (string)pj["type"]);
        }

        // A committed message is no longer handed out nor counted.
        void Commit(HttpListenerContext context)
        {
            JObject q = JObject.Parse(ReadBody(context.Request));
            JObject message = Message((string)q["msg"], (string)q["lcl"]);
            if (message == null) { Erreur(context, 404, 404, "Message inconnu : " + q["msg"]); return; }
            message["etat"] = "traite";
            Enregistrer(message);
            Reply(context, 204, "");
        }

        void ChangeLra(HttpListenerContext context)
        {
            JObject q = JObject.Parse(ReadBody(context.Request));
            string ancien = (string)q["ancLcl"], nouveau = (string)q["nouvLcl"];
            List<string> projets = q["pjts"] is JArray a ? a.Select(j => (string)j).ToList() : new List<string>();
            if (projets.Count == 0 || string.IsNullOrEmpty(nouveau)) { Erreur(context, 400, 400, "Projets ou nouveau LRA absents"); return; }
            Directory.CreateDirectory(Path.Combine(Folder, "lra"));
            foreach (string projet in projets)
                File.WriteAllText(Path.Combine(Folder, "lra", Path.GetFileName(projet)), nouveau);
            foreach (JObject message in Messages().Where(m => (string)m["lcl"] == ancien))
            {
                message["lcl"] = nouveau;
                Enregistrer(message);
            }
            Reply(context, 204, "");
        }

        // 200 when the conversation is released now, 204 when it already was.
        void Liberation(HttpListenerContext context)
        {
            JObject q = JObject.Parse(ReadBody(context.Request));
            string conv = (string)q["conv"];
            if (string.IsNullOrEmpty(conv) || !Directory.Exists(Conversation(conv)))
            {
                Erreur(context, 404, 404, "Conversation inconnue : " + conv);
                return;
            }
            string liberee = Path.Combine(Conversation(conv), "liberee");
            if (File.Exists(liberee)) { Reply(context, 204, ""); return; }
            File.WriteAllText(liberee, q.ToString());
            Json(context, 200, new JObject { ["conv"] = conv });
        }

        // Count of the messages waiting in the office's mailbox (balDest = crpcen) for this LRA;
        // 204 for a mailbox that never received anything.
        void Nombre(HttpListenerContext context)
        {
            JObject q = JObject.Parse(ReadBody(context.Request));
            string crpcen = (string)q["crpcen"];
            if (string.IsNullOrEmpty(crpcen)) { Erreur(context, 400, 400, "crpcen obligatoire"); return; }
            if (!Messages().Any(m => (string)m["balDest"] == crpcen)) { Reply(context, 204, ""); return; }
            int nb = EnAttente((string)q["lcl"], Types(q)).Count(m => (string)m["balDest"] == crpcen);
            Json(context, 200, new JObject { ["nb"] = nb });
        }

        static string Nom(HttpContent champ) => champ.Headers.ContentDisposition.Name?.Trim('"');

        static List<string> Types(JObject q) =>
            q["dmgs"] is JArray a ? a.Select(j => (string)j).ToList() : new List<string>();

        string Conversation(string conv) => Path.Combine(Folder, "conversations", Path.GetFileName(conv));

        string DossierMessage(string msg)
        {
            string nom = Path.GetFileName(msg ?? "");
            return nom.Length == 0 ? null : Path.Combine(Folder, "messages", nom);
        }

        IEnumerable<JObject> Messages()
        {
            string dossier = Path.Combine(Folder, "messages");
            if (!Directory.Exists(dossier)) return Enumerable.Empty<JObject>();
            return Directory.GetFiles(dossier, "message.json", SearchOption.AllDirectories)
                .Select(f => JObject.Parse(File.ReadAllText(f)))
                .OrderBy(m => (string)m["metadata"]["dateEnvoi"], StringComparer.Ordinal);
        }

        IEnumerable<JObject> EnAttente(string lcl, List<string> types) =>
            Messages().Where(m => (string)m["etat"] == "attente" && (string)m["lcl"] == lcl && types.Contains((string)m["dmg"]));

        JObject Message(string msg, string lcl)
        {
            string dossier = DossierMessage(msg);
            string fichier = dossier == null ? null : Path.Combine(dossier, "message.json");
            if (fichier == null || !File.Exists(fichier)) return null;
            JObject message = JObject.Parse(File.ReadAllText(fichier));
            return (string)message["lcl"] == lcl ? message : null;
        }

        void Enregistrer(JObject message) =>
            File.WriteAllText(Path.Combine(DossierMessage((string)message["msg"]), "message.json"), message.ToString());

        static void Json(HttpListenerContext context, int statut, JObject corps) =>
            Reply(context, statut, corps.ToString(Formatting.None), "application/json; charset=utf-8");

        static void Erreur(HttpListenerContext context, int statut, int code, string message) =>
            Reply(context, statut, "{\"code\": " + code + ", \"message\": " + JsonConvert.ToString(message) + "}", "application/json; charset=utf-8");
    }
}
