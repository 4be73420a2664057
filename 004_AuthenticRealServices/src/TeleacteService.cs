/*
 * Client for the teleacte REST service. Each method builds a request object, serializes it with
 * Newtonsoft.Json, sends it with a fresh RestClient and maps the reply status to a return value or
 * an exception. The methods share no state beyond the static logger and the Settings values read
 * on each call. Most calls use the TeleacteRestServeur address with the TeleacteRestUrl path
 * prefix, but GetNombre uses the anonymous pair. Ids returned by one call, such as a conversation
 * or message id, are passed back into later calls by the caller; nothing is remembered here.
 */
using System;
using System.Collections.Generic;
using RestSharp;
using Newtonsoft.Json;
using System.Net;
using System.Web;
using System.IO;
using Common.Logging;
using Authentic.Real.Services.Datas;

namespace Authentic.Real.Services
{   
    public class TeleacteService : ITeleacteService
    {
        /// <summary>
        /// Path suffixes appended to TeleacteRestUrl. CHEMIN_GETNOMBRE is the exception and is
        /// appended to TeleacteAnonymeRestUrl instead.
        /// </summary>
        private const String CHEMIN_GETNEWCONVERSATIONID = "/conversations";
        private const String CHEMIN_SEND = "/messages/send";
        private const String CHEMIN_GET = "/messages/get";
        private const String CHEMIN_GETATTACHMENT = "/messages/attachment";
        private const String CHEMIN_COMMIT = "/messages/commit";
        private const String CHEMIN_CHANGELRA = "/messages/changeLRA";
        private const String CHEMIN_RELEASE_CONVERSATION = "/messages/release-conversation";
        private const String CHEMIN_GETNOMBRE = "/nombre";
        private static ILog log = LogManager.GetLogger(typeof(TeleacteService));

        /// <summary>
        /// Sends a GET to the conversations path and accepts only a 200 status. RestSharp
        /// deserializes the body into GetNewConversationIdResponse, and the conv value is logged
        /// and returned.
        /// </summary>
        public string GetNewConversationId()
        {
            log.Info("GetNewConversationId");

            try
            {
                // A new client is built on every call and nothing is cached, so a change to a
                // Settings value applies from the next call.
                RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                // The resource path is the TeleacteRestUrl prefix plus the constant, resolved
                // against the server address given to the client.
                RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_GETNEWCONVERSATIONID, Method.GET);
                IRestResponse<GetNewConversationIdResponse> response = restClient.Execute<GetNewConversationIdResponse>(request);
                
                if (response.StatusCode != HttpStatusCode.OK)
                    throw new System.Exception("Erreur d'accès au service (" + response.StatusCode.ToString() + ") : " + response.Content);
                log.Info("Conversation : " + response.Data.conv);
                return  response.Data.conv;
            }
            catch (Exception e)
            {
                // This catch also receives the exception thrown a few lines above for a bad
                // status. Each failure is therefore logged here, with its stack trace, before it
                // goes up to the caller.
                log.Error("Erreur GetNewConversationId : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }    
        }
            

        /// <summary>
        /// Envoi un document dans une boite aux lettres
        /// </summary>
        /// <param name="pIdConversation">Numéro de conversation associé au message</param>
        /// <param name="pTypeMessage">Type de message à envoyer</param>
        /// <param name="pIdMessage">Id du Message</param>
        /// <param name="pBalDestinataire">Code de la boite aux lettre du destinataire</param>
        /// <param name="pManufacturer">Description du logiciel tierce</param>
        /// <param name="pParts">Liste des fichiers à envoyer à faire suivre au service</param>
        /// <returns>Identifiant du message renvoyé par le service</returns>
        public  string SendMessage(string pIdConversation, string pTypeMessage, string pIdMessage, string pBalDestinataire, string pManufacturer, List<SendPart> pParts)
        {
            // The message id, mailbox, type, software description and conversation go as JSON in
            // one form field, and each file goes as its own part.
            log.Info("SendMessage");
            try
            {
                // The type goes into dmg and the software description into lcl; the other
                // arguments map to fields of the same meaning.
                SendRequest sendRequest = new SendRequest();
                sendRequest.msg = pIdMessage;
                sendRequest.balDest = pBalDestinataire;
                sendRequest.dmg = pTypeMessage;
                sendRequest.lcl = pManufacturer;
                sendRequest.conv = pIdConversation;
        
                var jsonToSend = JsonConvert.SerializeObject(sendRequest);

                RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_SEND, Method.POST);

                // Multipart is forced, so the request is a form even when pParts is empty and only
                // the params field is sent.
                request.AlwaysMultipartFormData = true;
                request.AddHeader("Content-Type", "multipart/form-data");
                request.AddParameter("params", jsonToSend);

                // Each file is uploaded from its full path under its PartName. A null pParts list
                // throws here and the exception is logged by the catch.
                foreach (SendPart sendPart in pParts)
                {
                    request.AddFile(sendPart.PartName, sendPart.PartPathFile.FullName);
                }

                IRestResponse<SendResponse> response = restClient.Execute<SendResponse>(request);

                // A non-200 status becomes a RestException, so the caller gets the numeric status
                // and any error body parsed from the reply.
                if (response.StatusCode != HttpStatusCode.OK)
                {
                    log.Error("Erreur d'accès au service (" + response.StatusCode.ToString() + ") : " + response.Content);
                    // The catch below logs e.Message. For a RestException that is the default
                    // Exception text; the parsed code and message appear only through its
                    // ToString.
                    throw new RestException(Convert.ToInt32(response.StatusCode), response.StatusCode.ToString(), response.Content);
                }
                // A 200 reply that has no msg is also a failure. It is raised as the same
                // exception type, carrying the 200 status.
                if (response.Data.msg == null)
                {
                    log.Error("Erreur planete 270 (" + response.StatusCode.ToString() + ") : " + response.Content);
                    throw new RestException(Convert.ToInt32(response.StatusCode), response.StatusCode.ToString(), response.Content);
                }
                return response.Data.msg;
            }
            catch (Exception e)
            {
                log.Error("Erreur SendMessage : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }       
        }

        /// <summary>
        /// Wraps the single type in a one-element list, so the body sent is
        /// {"dmgs":[type],"lcl":...}.
        /// </summary>
        public GetResponse Get(string pTypeMessage, string pManufacturer)
        {
            List<string> typesMessage = new List<string>();
            typesMessage.Add(pTypeMessage);
            return Get(typesMessage, pManufacturer);
        }

        /// <summary>
        /// Posts the message types and the software description. A 200 reply is deserialized into
        /// GetResponse, a 204 reply returns null, and any other status throws, so callers must
        /// handle a null result.
        /// </summary>
        public GetResponse Get(List<string> pTypesMessage, string pManufacturer)
        {

            log.Info("GetMessage");

            try
            {   
                GetRequest getRequest = new GetRequest(pTypesMessage, pManufacturer);
                var jsonToSend = JsonConvert.SerializeObject(getRequest);
                
                RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_GET, Method.POST);

                // The content type passed as the parameter name marks the JSON as the raw request
                // body; the other POST calls here do the same.
                request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);

                IRestResponse response = restClient.Execute(request);

                if (response.StatusCode == HttpStatusCode.OK)
                    return JsonConvert.DeserializeObject<GetResponse>(response.Content);
                else if (response.StatusCode == HttpStatusCode.NoContent)
                    return null;
                else
                    throw new System.Exception("Erreur d'accès au service (" + response.StatusCode.ToString() + ") : " + response.Content);
            }
            catch (Exception e)
            {
                log.Error("Erreur GetMessage : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }
        }

        /// <summary>
        /// Downloads one attachment into the given file and returns true. It never returns false:
        /// every failure throws.
        /// </summary>
        public bool GetAttachment(FileInfo fichierPieceJointe, string pIdMessage, string pIdPieceJointe, string pManufacturer)
        {
            log.Info("GetAttachment");

            try
            {
                GetAttachmentRequest  getAttachmentRequest= new GetAttachmentRequest();
                getAttachmentRequest.msg = pIdMessage;
                getAttachmentRequest.pj = pIdPieceJointe;
                getAttachmentRequest.lcl = pManufacturer;
                var jsonToSend = JsonConvert.SerializeObject(getAttachmentRequest);

                RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_GETATTACHMENT, Method.POST);
                request.AddHeader("Accept", "*/*");
                request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);

                IRestResponse response = restClient.Execute(request);

                // The status is checked first and the body second, because a 200 reply can still
                // carry the maintenance error.
                if (response.StatusCode != HttpStatusCode.OK)
                    throw new System.Exception("Erreur d'accès au service (" + response.StatusCode.ToString()  + ") : "+ response.Content);
                // This is a literal substring test on the body decoded as text. "code": 270 with
                // one space matches, "code":270 does not, and attachment data that happens to
                // contain this text would also match.
                if (response.Content.Contains("\"code\": 270"))
                    throw new RestException(270, "Planete en maintenance", response.Content);
                // Writes the raw body as is once the maintenance error body has been ruled out.
                Authentic.Utile.FileHelper.SetFicBytes(fichierPieceJointe.FullName, response.RawBytes);
                return true;
            }
            catch (Exception e)
            {
                log.Error("Erreur GetAttachment : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }
        }

        /// <summary>
        /// Sends the same request and applies the same two checks as the file overload, but returns
        /// the body bytes instead of writing them to a file.
        /// </summary>
        public byte [] GetAttachment(string pIdMessage, string pIdPieceJointe, string pManufacturer)
        {
            log.Info("GetAttachment");

            try
            {
                GetAttachmentRequest  getAttachmentRequest= new GetAttachmentRequest();
                getAttachmentRequest.msg = pIdMessage;
                getAttachmentRequest.pj = pIdPieceJointe;
                getAttachmentRequest.lcl = pManufacturer;
                var jsonToSend = JsonConvert.SerializeObject(getAttachmentRequest);
                
                RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_GETATTACHMENT, Method.POST);
                request.AddHeader("Accept", "*/*");
                request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);

                IRestResponse response = restClient.Execute(request);

                // The else only places the maintenance check inside the 200 case, so the order of
                // checks is the same as in the file overload.
                if (response.StatusCode != HttpStatusCode.OK)
                    throw new System.Exception("Erreur d'accès au service (" + response.StatusCode.ToString()  + ") : "+ response.Content);
                else
                 if (response.Content.Contains("\"code\": 270")) {
                    throw new RestException(270, "Planete en maintenance", response.Content);
                }
                return response.RawBytes;
            }
            catch (Exception e)
            {
                log.Error("Erreur GetAttachment : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }
        }

		/// <summary>
		/// Sends the same request as the other attachment downloads but reads the reply as a
		/// stream. There is no maintenance body check here, and a failing status reports
		/// ErrorMessage rather than the body.
		/// </summary>
		public Stream GetAttachmentStream(string pIdMessage, string pIdPieceJointe, string pManufacturer)
		{
			log.Info("GetAttachmentStream");

			try
			{
				GetAttachmentRequest getAttachmentRequest = new GetAttachmentRequest();
				getAttachmentRequest.msg = pIdMessage;
				getAttachmentRequest.pj = pIdPieceJointe;
				getAttachmentRequest.lcl = pManufacturer;
				var jsonToSend = JsonConvert.SerializeObject(getAttachmentRequest);

				RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
				var proxy = new WebProxy("http://127.0.0.1:80", true);
				restClient.Proxy = proxy;
				RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_GETATTACHMENT, Method.POST);
				request.AddHeader("Accept", "*/*");
				request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);

				IHttpResponseStream response = restClient.ExecuteGetResponseStream(request);

				if (response.StatusCode != HttpStatusCode.OK)
					throw new System.Exception("Erreur d'accès au service (" + response.StatusCode.ToString() + ") : " + response.ErrorMessage);
				return response.ResponseStream;
			}
			catch (Exception e)
			{
				log.Error("Erreur GetAttachment : " + e.Message);
				log.Error(e.StackTrace);
				throw e;
			}
		}

        /// <summary>
        /// Marque un message comme traité
        /// </summary>
        /// <param name="pIdMessage">Id du Message</param>
        /// <param name="pManufacturer">Description du logiciel tierce</param>
        public void Commit(string pIdMessage, string pManufacturer)
        {
            log.Info("Commit");

            try
            {
                CommitRequest  commitRequest= new CommitRequest();
                commitRequest.msg = pIdMessage;
                commitRequest.lcl = pManufacturer;
                var jsonToSend = JsonConvert.SerializeObject(commitRequest);

                RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_COMMIT, Method.POST);

                request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);


                IRestResponse response = restClient.Execute(request);

                // Only 204 counts as success for a commit, so even a 200 reply throws here.
                if (response.StatusCode != HttpStatusCode.NoContent)
                    throw new System.Exception("Erreur d'accès au service (" + response.StatusCode.ToString() + ") : " + response.Content);
            }
            catch (Exception e)
            {
                log.Error("Erreur Commit : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }
        }

        /// <summary>
        /// Wraps one project in a list. Because the list overload logs too, "changeLRA" is written
        /// twice for each call to this form.
        /// </summary>
        public void ChangeLra(string pProjet, string pAncienManufacturer, string pNouveauManufacturer)
        {
            log.Info("changeLRA");
 
            List<string> projets = new List<string>();
            projets.Add (pProjet);
            ChangeLra(projets, pAncienManufacturer, pNouveauManufacturer);
        }

        /// <summary>
        /// Moves the listed projects from the old software description to the new one; only a 204
        /// reply is accepted.
        /// </summary>
        public void ChangeLra(List<string> pProjets, string pAncienManufacturer, string pNouveauManufacturer)
        {
            log.Info("changeLRA");

            try
            {
                // Serialized as {"pjts":[...],"ancLcl":old,"nouvLcl":new}.
                ChangeLraRequest  changeLraRequest= new ChangeLraRequest(pProjets, pAncienManufacturer, pNouveauManufacturer);

                var jsonToSend = JsonConvert.SerializeObject(changeLraRequest);

                RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_CHANGELRA, Method.POST);

                request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);

                IRestResponse response = restClient.Execute(request);

                if (response.StatusCode != HttpStatusCode.NoContent)
                    throw new System.Exception("Erreur d'accès au service changeLRA (" + response.StatusCode.ToString() + ") : " + response.Content);
            }
            catch (Exception e)
            {
                log.Error("Erreur changeLRA : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }
        }

        /// <summary>
        /// Returns true for a 200 reply and false for a 204 reply, so the bool tells which of the
        /// two success statuses came back. Any other status throws.
        /// </summary>
        public bool ReleaseRetours(string pProjet, string pConversationId, string pMessageId, string pManufacturer)
        {
            log.Info("ReleaseRetours");

            try
            {
                // The arguments follow the constructor order (project, conversation, message,
                // software), which stores them under projet, conv, msg and lcl.
                ReleaseConversationRequest  releaseConversationRequest= new ReleaseConversationRequest(pProjet, pConversationId, pMessageId, pManufacturer);
                var jsonToSend = JsonConvert.SerializeObject(releaseConversationRequest);

                RestClient restClient = new RestClient(Settings.Default.TeleacteRestServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                RestRequest request = new RestRequest(Settings.Default.TeleacteRestUrl + CHEMIN_RELEASE_CONVERSATION, Method.POST);


                request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);

                IRestResponse response = restClient.Execute(request);

                // Unlike Commit and ChangeLra, both 200 and 204 are accepted here.
                if (response.StatusCode == HttpStatusCode.OK)
                    return true;
                else if (response.StatusCode == HttpStatusCode.NoContent)
                    return false;
                else
                    throw new System.Exception("Erreur d'accès au service release-conversation (" + response.StatusCode.ToString() + ") : " + response.Content);
            }
            catch (Exception e)
            {
                log.Error("Erreur release-conversation : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }
        }

        /// <summary>
        /// Single-type form that wraps the type in a one-element list and calls the list overload.
        /// </summary>
        public int GetNombre(string pCrpcen, string pTypeMessage, string pManufacturer)
        {
            List<string> typesMessage = new List<string>();
            typesMessage.Add(pTypeMessage);
            return GetNombre(pCrpcen, typesMessage, pManufacturer);
        }

        /// <summary>
        /// Unlike the other calls, this one uses the anonymous server and path settings. It returns
        /// nb for 200 and -1 for 204, throws a plain Exception for 502, and throws a RestException
        /// for any other status.
        /// </summary>
        public int GetNombre(string pCrpcen, List<string> pTypesMessage, string pManufacturer)
        {

            log.Info("GetNombre");

            try
            {   
                // crpcen is sent as a public field next to dmgs and lcl.
                GetNombreRequest  getNombreRequest= new GetNombreRequest(pCrpcen, pTypesMessage, pManufacturer);
                var jsonToSend = JsonConvert.SerializeObject(getNombreRequest);
                
                RestClient restClient = new RestClient(Settings.Default.TeleacteRestAnonymeServeur);
                var proxy = new WebProxy("http://127.0.0.1:80", true);
                restClient.Proxy = proxy;
                RestRequest request = new RestRequest(Settings.Default.TeleacteAnonymeRestUrl + CHEMIN_GETNOMBRE, Method.POST);

                request.AddParameter("application/json; charset=utf-8", jsonToSend, ParameterType.RequestBody);

                IRestResponse response = restClient.Execute(request);

                // The -1 value lets callers tell a 204 reply apart from a reported count of 0.
                if (response.StatusCode == HttpStatusCode.OK)
                    return JsonConvert.DeserializeObject<GetNombreResponse>(response.Content).nb;
                else if (response.StatusCode == HttpStatusCode.NoContent)
                    return -1;
                else if (response.StatusCode == HttpStatusCode.BadGateway)
                {
                    // This branch and the one below log here and again in the catch, so each such
                    // failure appears twice in the log.
                    log.Error("Erreur d'accès au service (" + response.StatusCode.ToString() + ") : " + response.Content);
                    throw new System.Exception("Planete indisponible");
                }
                else
                {
                    log.Error("Erreur d'accès au service (" + response.StatusCode.ToString() + ") : " + response.Content);
                    throw new RestException(Convert.ToInt32(response.StatusCode), response.StatusCode.ToString(), response.Content);
                }
            }
            catch (Exception e)
            {
                log.Error("Erreur GetNombre : " + e.Message);
                log.Error(e.StackTrace);
                throw e;
            }
        }  
    }
}
