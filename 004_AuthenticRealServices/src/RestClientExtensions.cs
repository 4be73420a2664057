using System.IO;
using System.Net;
using RestSharp;

namespace Authentic.Real.Services
{
    /// <summary>
    /// Exécution d'une requête RestSharp en laissant le corps de la réponse en flux.
    /// </summary>
    public static class RestClientExtensions
    {
        private class HttpResponseStream : IHttpResponseStream
        {
            public HttpStatusCode StatusCode { get; set; }
            public string ErrorMessage { get; set; }
            public Stream ResponseStream { get; set; }
        }

        /// <summary>
        /// Exécute la requête et rend le corps de la réponse sous forme de flux, sans le charger en
        /// mémoire : il est recopié au fil de la lecture dans un fichier temporaire, effacé à la
        /// fermeture du flux. Hors statut 200, ErrorMessage porte le corps de la réponse (ou la cause
        /// de l'échec réseau) et ResponseStream est null.
        /// </summary>
        public static IHttpResponseStream ExecuteGetResponseStream(this RestClient pClient, IRestRequest pRequest)
        {
            HttpResponseStream resultat = new HttpResponseStream();
            // RestSharp ferme la réponse dès le retour de l'écrivain : le corps est donc recopié.
            pRequest.AdvancedResponseWriter = (flux, reponse) =>
            {
                if (reponse.StatusCode == HttpStatusCode.OK)
                {
                    FileStream fichier = new FileStream(Path.GetTempFileName(), FileMode.Create, FileAccess.ReadWrite,
                        FileShare.None, 81920, FileOptions.DeleteOnClose);
                    flux.CopyTo(fichier);
                    fichier.Position = 0;
                    resultat.ResponseStream = fichier;
                }
                else
                    using (StreamReader lecteur = new StreamReader(flux))
                        resultat.ErrorMessage = lecteur.ReadToEnd();
            };
            IRestResponse response = pClient.Execute(pRequest);
            resultat.StatusCode = response.StatusCode;
            if (response.ErrorException != null)
            {
                resultat.ErrorMessage = response.ErrorMessage;
                if (resultat.ResponseStream != null)
                    resultat.ResponseStream.Dispose();
                resultat.ResponseStream = null;
            }
            return resultat;
        }
    }
}
