/*
 * Body of the anonymous count call. Newtonsoft.Json writes the public crpcen field alongside the
 * properties. The constructor's list replaces the default empty one, even when the argument is
 * null.
 */
using System.Collections.Generic;

namespace Authentic.Real.Services
{
    public class GetNombreRequest
    {
        public string crpcen;
        public List<string> dmgs { get; } = new List<string>();
        public string lcl { get; }

        public GetNombreRequest(string pCrpcen, List<string> pDmgs, string pLcl)
        {
            crpcen = pCrpcen;
            dmgs = pDmgs;
            lcl = pLcl;
        }
    }
}
