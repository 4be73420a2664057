using System;
using System.Net;

namespace Authentic.Real.Services
{
    public class Commune : IDGFIPService
    {
        /// <summary>
        /// Downloads the municipality reference list into pFichierDest; returns true on success and
        /// otherwise throws.
        /// </summary>
        public bool GetListe(string pFichierDest)
        {
            try {

                WebClient webClient = new WebClient();
                WebProxy proxy = new WebProxy();
                // Replaces the proxy created just above; only this one is used.
                proxy = new WebProxy("127.0.0.1");
                proxy.UseDefaultCredentials = true;
                proxy.BypassProxyOnLocal = false;
                webClient.Proxy = proxy;
                webClient.DownloadFile(Settings.Default.TeleacteReferentielDGFIP + Settings.Default.FichierCommuneDGFIP , pFichierDest);
                return true;
            }
            catch(Exception ex)
            {
                // Rethrows with the message and stack trace flattened into text; the original
                // exception type is lost.
                throw new System.Exception(ex.Message + " " + ex.StackTrace) ;
            }

        }
    }
}
