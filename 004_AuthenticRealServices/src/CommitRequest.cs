/*
 * Body of TeleacteService.Commit, serialized by Newtonsoft.Json as msg and lcl.
 */
namespace Authentic.Real.Services
{
    public class CommitRequest
    {       
        public string msg { get; set; }
        public string lcl { get; set; }
    }
}
