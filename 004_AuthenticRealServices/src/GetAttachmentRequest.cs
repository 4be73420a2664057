/*
 * Body shared by the three TeleacteService attachment downloads, serialized as msg, pj and lcl.
 */
namespace Authentic.Real.Services
{
    public class GetAttachmentRequest
    {       
        public string msg { get; set; }
        public string pj { get; set; }
        public string lcl { get; set; }
    }
}
