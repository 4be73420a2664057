/*
 * Error body shape that RestException tries to read from a failing response.
 */
namespace Authentic.Real.Services
{
    public class RestErrorResponse
    {       
        public string code { get; set; }
        public string message { get; set; }
    }
}
