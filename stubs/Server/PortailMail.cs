// Stand-in for the portal's REST mail service (Authentic.Portail.Services.Rest.MailService):
// GET /rest/mail/etatActivationNouvelleInterface answers "true" when <folder>/nouvelleInterface.txt
// starts with 1, else "false" (folder: .run/server/rest_mail).
using System.IO;
using System.Net;

namespace Server
{
    public class PortailMail : Service
    {
        public override string Prefix { get { return "/rest/mail/"; } }

        public override void Handle(HttpListenerContext context)
        {
            if (context.Request.Url.AbsolutePath != Prefix + "etatActivationNouvelleInterface")
            {
                Reply(context, 404, "");
                return;
            }
            string drapeau = Path.Combine(Folder, "nouvelleInterface.txt");
            bool active = File.Exists(drapeau) && File.ReadAllText(drapeau).Trim().StartsWith("1");
            Reply(context, 200, active ? "true" : "false");
        }
    }
}
