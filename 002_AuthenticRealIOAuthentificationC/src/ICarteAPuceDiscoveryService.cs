/*
 * Contract for finding the inserted card: whether one is present, and two properties that read it.
 */
namespace Authentic.Real.IO.Authentification.CarteAPuce
{
    public interface ICarteAPuceDiscoveryService
    {
        ICarteAPuce CurrentInfos { get; }

        ICarteAPuce Current { get; }

        bool CarteDetectee { get; }
    }
}
