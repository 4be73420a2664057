// Stand-in for the portal's "sixth sense" (RaoVB's Mod6emeSens): it learns the answers the users give
// to the drafting questions and suggests the likeliest one. Folder .run/server/sixthSense.
//   POST /sixthSense/   form fields commande, idActe, menuDemand ("menu-index"), valeurAutorisee
//       ("{'autorisee': [{'valeur':2}, ...]}") and infoAAjouter ("{'infoAAjouter': [{'menu':'M',
//       'index'=3, 'valeur':2}, ...]}"). Each answer of infoAAjouter is appended to choix.txt
//       ("menu-index|value", UTF-8). With commande=find the answer is the allowed value most often
//       chosen for menuDemand: {"choixProbable": {"choix": 2, "p": 0.75}} (p: its share among the
//       allowed answers), or {} when none was.
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using Newtonsoft.Json.Linq;

namespace Server
{
    public class SixiemeSens : Service
    {
        static readonly object Verrou = new object();

        public override string Prefix { get { return "/sixthSense/"; } }

        public override void Handle(HttpListenerContext context)
        {
            var form = HttpUtility.ParseQueryString(context.Request.HttpMethod == "POST" ? ReadBody(context.Request, Encoding.UTF8) : context.Request.Url.Query.TrimStart('?'), Encoding.UTF8);
            string choix = Path.Combine(Folder, "choix.txt");
            var reponse = new JObject();
            lock (Verrou)
            {
                foreach (Match m in Regex.Matches(form["infoAAjouter"] ?? "", @"'menu'\s*:\s*'([^']*)'\s*,\s*'index'\s*[:=]\s*'?([^,'}\s]*)'?\s*,\s*'valeur'\s*:\s*(-?\d+)"))
                    File.AppendAllText(choix, m.Groups[1].Value + "-" + m.Groups[2].Value + "|" + m.Groups[3].Value + "\n", new UTF8Encoding(false));
                if (form["commande"] == "find")
                {
                    var autorisees = Regex.Matches(form["valeurAutorisee"] ?? "", @"'valeur'\s*:\s*(-?\d+)").Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).ToList();
                    var reponses = (File.Exists(choix) ? File.ReadAllLines(choix, Encoding.UTF8) : new string[0])
                        .Select(l => l.Split('|')).Where(c => c.Length == 2 && c[0] == form["menuDemand"])
                        .Select(c => int.Parse(c[1])).Where(autorisees.Contains).ToList();
                    var meilleur = reponses.GroupBy(v => v).OrderByDescending(g => g.Count()).ThenBy(g => g.Key).FirstOrDefault();
                    if (meilleur != null)
                        reponse["choixProbable"] = new JObject { ["choix"] = meilleur.Key, ["p"] = (double)meilleur.Count() / reponses.Count };
                }
            }
            Reply(context, 200, reponse.ToString(), "application/json; charset=utf-8");
        }
    }
}
