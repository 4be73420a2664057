/*
 * Exception that carries an HTTP status code, its text and the raw response body. The constructor
 * tries once to read that body as a code and message pair, and a parse failure just leaves
 * RestError null. The base Exception gets no message, so the status and body show only through
 * these properties and ToString.
 */
using System;
using Newtonsoft.Json;

namespace Authentic.Real.Services
{
    public class RestException : Exception
    {
        public int StatusCode { get; }
        public string StatusLib { get; }
        public string RestErrorContent { get; }
        public RestErrorResponse RestError { get; }

        public RestException(int pStatusCode, string pStatusLib, string RestContent)
        {
            StatusCode = pStatusCode;
            StatusLib = pStatusLib;
            RestErrorContent = RestContent;

            try {
                RestError = JsonConvert.DeserializeObject<RestErrorResponse>(RestContent);
            }
            catch (Exception)
            {
            }
        }

        public override string ToString()
        {
            // Example: a body of {"code":"270","message":"x"} gives "(270) : x", and an unparsable
            // body is returned as it stands.
            return RestError != null ? $"({RestError.code}) : {RestError.message}" : RestErrorContent;
        }
    }
}
