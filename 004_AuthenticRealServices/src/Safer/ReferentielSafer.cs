using System;
using System.Text;
using Common.Logging;
using System.Net;


namespace Authentic.Real.Services.Safer
{
    /// <summary>
    /// Downloads the SAFER reference files from a configured base URL. Every failure is logged and
    /// returned as an empty string, never thrown.
    /// </summary>
    public class ReferentielSafer
    {
        // Constantes
        public const string FichierTarifDtr = "Safertarifdtr.xml";
        public const string FichierEligible = "Safereligibledemat.xml";
        public const string FichierDepartement = "Saferdepartement.xml";

        // Attributs
        private static readonly ILog log = LogManager.GetLogger(typeof(ReferentielSafer));

        /// <summary>
        /// Méthode permettant de récupérer le référentiel des tarifs dta/dtr
        /// </summary>
        public string GetTarifDtr()
        {
            log.Info("GetTarifDtr");
            return this.GetFichier(ReferentielSafer.FichierTarifDtr);
        }

        /// <summary>
        /// Méthode permettant de récupérer le référentiel des territoires éligibles à la télétransmission
        /// </summary>
        public string GetEligible()
        {
            log.Info("GetEligible");
            return this.GetFichier(ReferentielSafer.FichierEligible);
        }

        /// <summary>
        /// Méthode permettant de récupérer le référentiel des codes natures imposition départementaux
        /// </summary>
        public string GetDepartement()
        {
            log.Info("GetDepartement");
            return this.GetFichier(ReferentielSafer.FichierDepartement);
        }

        /// <summary>
        /// Méthode permettant de récupérer le référentiel SAFER
        /// </summary>
        public string GetFichier(string pFichierReferentiel)
        {
            log.Info("GetFichier référentiel Safer : " + pFichierReferentiel);
            WebClient wc;
            String sFichier;
            try
            {
                wc = new WebClient();
                WebProxy proxy = new WebProxy();
                proxy = new WebProxy("127.0.0.1");
                // The proxy authenticates with the current Windows identity's credentials.
                proxy.UseDefaultCredentials = true;
                // Setting this to false sends local addresses through the proxy too.
                proxy.BypassProxyOnLocal = false;
                wc.Encoding = new System.Text.UTF8Encoding(false);
                wc.Proxy = proxy;
                // Plain concatenation adds no separator, so the configured base URL must end with
                // '/' for the file name to land in the right path.
                sFichier = wc.DownloadString(Properties.Settings.Default.UrlReferentielSafer + pFichierReferentiel);
            }
            catch (Exception ex)
            {
                log.Error("Erreur lors de la récupération du fichier : ", ex);
                // Callers cannot tell a failed download from an empty file, since both give an
                // empty string.
                sFichier = "";
            }
            return sFichier;
        }
    }
}
