/*
 * Body of the changeLRA call, serialized by Newtonsoft.Json as pjts, ancLcl and nouvLcl. The
 * constructor's list replaces the default empty list, so a null argument leaves pjts null.
 */
using System.Collections.Generic;

namespace Authentic.Real.Services
{
    public class ChangeLraRequest
    {
        public List<string> pjts { get; } = new List<string>();
        public string ancLcl { get; }
        public string nouvLcl { get; }
    
        public ChangeLraRequest(List<string> pPjts, string pAncLcl, string pNouvLcl)
        {
            pjts = pPjts;
            ancLcl = pAncLcl;
            nouvLcl = pNouvLcl;
        }
    }
}
