/*
 * Contract for a read smart card: its DN, its signature image, its role flags, and holder details
 * through GetInfos.
 */
namespace Authentic.Real.IO.Authentification.CarteAPuce
{
    public interface ICarteAPuce
    {
        string Dn { get; }
        System.Drawing.Image Signature { get; }
        bool IsNotaire { get; }
        bool IsClerc { get; }

        InfosCarte GetInfos();
    }
}
