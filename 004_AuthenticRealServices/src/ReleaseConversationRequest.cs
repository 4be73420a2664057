/*
 * Body of the release-conversation call. The constructor takes the project, conversation id,
 * message id and software description in that order, and stores them in projet, conv, msg and lcl,
 * which is not the argument order.
 */
namespace Authentic.Real.Services
{
    public class ReleaseConversationRequest
    {
        public string projet { get; }
        public string lcl { get; }
        public string conv { get; }
        public string msg { get; }

        public ReleaseConversationRequest(string pProjet, string pConversationId, string pMsgId, string pLcl)
        {
            projet = pProjet;
            lcl = pLcl;
            conv = pConversationId;
            msg = pMsgId;
        }
    }
}
