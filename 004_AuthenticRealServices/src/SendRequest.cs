/*
 * Multipart params field of SendMessage: message id, destination mailbox, type, software
 * description and conversation.
 */
namespace Authentic.Real.Services
{
    public class SendRequest
    {
        public string msg { get; set; }
        public string balDest { get; set; }
        public string dmg { get; set; }
        public string lcl { get; set; }
        public string conv { get; set; }
    }
}
