/*
 * Body of the message fetch, serialized as dmgs and lcl. A null list passed to the constructor
 * replaces the default empty list.
 */
using System.Collections.Generic;

namespace Authentic.Real.Services
{
    public class GetRequest
    {
        public List<string> dmgs { get; } = new List<string>();
        public string lcl { get; }

        public GetRequest(List<string> pDmgs, string pLcl)
        {
            dmgs = pDmgs;
            lcl = pLcl;
        }
    }
}
