/*
 * Posts a timestamped information request to the service at the UrlSpfDgfip setting and hands back
 * the raw response body as a string, leaving any parsing to the caller. A new RestClient is built
 * on each call, with no proxy set here, unlike TeleacteService. Any status other than 200 or 201
 * becomes an exception. Every exception is logged with its stack trace and then rethrown.
 */
using System;
using RestSharp;
using System.Net;
using Common.Logging;

namespace Authentic.Real.Services
{   
    public class SpfService : ISpfService
    {
        private const String CHEMIN_DEMANDEINFORMATIONSPF = "/demandeInformationsSPF";
        private static ILog log = LogManager.GetLogger(typeof(SpfService));

        public string DemandeInformationSpf ()
        {
            log.Info("DemandeInformationSpf");

            try
            {
                RestClient restClient = new RestClient(Settings.Default.UrlSpfDgfip);
                RestRequest request = new RestRequest(CHEMIN_DEMANDEINFORMATIONSPF, Method.POST);
                // The local time is used with milliseconds fixed at 000 and a literal +0000
                // suffix; for example, 14:07:09 local time becomes ...T14:07:09.000+0000.
                String horodatage = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.000+0000");
                request.AddHeader("Content-type", "application/json");
                request.AddHeader("Accept", "application/json");

                // The JSON is built by hand with the single horodatageDemande key instead of going
                // through a serializer.
                var jsonToSend = "{\"horodatageDemande\":\"" + horodatage + "\"}";

                request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);

                IRestResponse response = restClient.Execute(request);

                // Both 200 and 201 count as success. The message of the thrown exception includes
                // the status name and the body.
                if ((response.StatusCode != HttpStatusCode.OK) && ((response.StatusCode != HttpStatusCode.Created)))
                    throw new System.Exception("Erreur d'accès au service (" + response.StatusCode.ToString() + ") : " + response.Content);
                return response.Content;
            }
            catch (Exception e)
            {
                log.Error("Erreur DemandeInformationSpf : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }
        }

    }
}
