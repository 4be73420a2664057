// Stand-in for ServiceReal2009.exe, the card helper that 002's ServiceReal2009 launches:
//   TESTCARTE     exits 1 when a card is in the reader, else 0;
//   GETSIGNATURE  writes Fichiers\DnDeLaCarte.txt and ImageDeLaSignature.gif and exits 1 for a
//                 notary's card, 0 for a clerk's (2 when the card cannot be read).
// It answers through 003's ServiceRealOTManager, so the card is read the one way, from the otspiapi
// stand-in; its config (ServiceReal2009.exe.config) gives the WSOID endpoint.
using System.Drawing;
using Authentic.Real.IO.Authentification.CarteAPuce;
using Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce.ServiceRealOT;

namespace ServiceReal2009
{
    static class Program
    {
        static int Main(string[] args)
        {
            var manager = new ServiceRealOTManager(false);
            switch (args.Length > 0 ? args[0].ToUpperInvariant() : "")
            {
                case "TESTCARTE":
                    return manager.CarteDetectee ? 1 : 0;
                case "GETSIGNATURE":
                    Image signature = null;
                    if (manager.GetSignatureCarte(ref signature) != 0) return 2;
                    InfosCarte infos = manager.GetInfosCarteWsOid(3);
                    return infos != null && infos.Profile == InfosCarte.E_PROFILE.NOTAIRE ? 1 : 0;
                default:
                    return 2;
            }
        }
    }
}
