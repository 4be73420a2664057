/*
 * Empty class with only a parameterless constructor and no logic.
 */
namespace Authentic.Logging
{
    public class LoggingPlaceholder
    {
        public LoggingPlaceholder()
        {

        }
    }
}
