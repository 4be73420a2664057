/*
 * Reply of SendMessage; a null msg on a 200 status is treated as an error.
 */
namespace Authentic.Real.Services
{
    public class SendResponse
    {
        public string msg { get; set; }
    }
}
