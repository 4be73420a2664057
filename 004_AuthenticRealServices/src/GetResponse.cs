/*
 * Newtonsoft.Json target for a 200 reply to TeleacteService.Get. It holds one message with its
 * mailbox codes, type, conversation, free string metadata and a list of attachment descriptors.
 * Every attachment field, including size, is kept as a string, so nothing here is parsed or
 * range-checked.
 */
using System.Collections.Generic;

namespace Authentic.Real.Services
{
    public class GetResponse
    {
        public string msg { get; set; }
        public string balSource { get; set; }
        public string balDest { get; set; }
        public string dmg { get; set; }
        public string lcl { get; set; }
        public string conv { get; set; }
        public string sauve { get; set; }
        public Dictionary <string,string> metadata { get; set; }
        public List <PieceJointe> pjs { get; set; }

    }

    public class PieceJointe
    {
        public string code { get; set; }
        public string type { get; set; }
        public string hash { get; set; }
        public string hashType { get; set; }
        public string size { get; set; }
    }
}
