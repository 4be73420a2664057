/*
 * Declares a single call, DemandeInformationSpf, returning its result as a string.
 */
namespace Authentic.Real.Services
{
    public interface ISpfService
    {
        string DemandeInformationSpf();
    }
}
