/*
 * Reply of the count call; GetNombre returns nb when the status is 200.
 */
namespace Authentic.Real.Services
{
    public class GetNombreResponse
    {
        public int nb { get; set; }
    }
}
