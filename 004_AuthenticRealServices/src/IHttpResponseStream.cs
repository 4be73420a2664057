using System.IO;
using System.Net;

namespace Authentic.Real.Services
{
    /// <summary>
    /// Réponse HTTP dont le corps n'est pas chargé en mémoire : le flux reste ouvert et appartient à
    /// l'appelant, qui doit le fermer.
    /// </summary>
    public interface IHttpResponseStream
    {
        HttpStatusCode StatusCode { get; }
        string ErrorMessage { get; }
        Stream ResponseStream { get; }
    }
}
