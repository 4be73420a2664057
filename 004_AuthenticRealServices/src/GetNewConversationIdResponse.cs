/*
 * Type RestSharp fills from the reply to the conversations GET; GetNewConversationId returns conv.
 */
namespace Authentic.Real.Services
{
    public class GetNewConversationIdResponse
    {
        public string conv { get; set; }
    }
}
