/*
 * Performs the same proxied download as Commune.GetListe, but for the file named by the
 * FichierSpfDGFIP setting. Unlike Commune, any exception is swallowed and reported as false, so
 * the cause is not kept and callers only see the boolean.
 */
using System;
using System.Net;

namespace Authentic.Real.Services
{
    public class Spf : IDGFIPService
    {
        public bool GetListe(string pFichierDest)
        {
            try {

                WebClient webClient = new WebClient ();
                WebProxy proxy = new WebProxy();
                proxy = new WebProxy("127.0.0.1");
                proxy.UseDefaultCredentials = true;
                proxy.BypassProxyOnLocal = false;
                webClient.Proxy = proxy;
                webClient.DownloadFile(Settings.Default.TeleacteReferentielDGFIP+Settings.Default.FichierSpfDGFIP, pFichierDest );

            }
            catch(Exception)
            {
                return false;
            }

            return true;
        }
    }
}
