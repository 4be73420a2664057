/*
 * Creates AuthenticLogger instances for Common.Logging from configuration properties. The
 * constructor reads each setting once, using a default when a key is missing or cannot be parsed,
 * and CreateLogger copies every value onto each new logger, so all loggers share one
 * configuration.
 */
using System.Linq;
using Common.Logging.Factory;
using Common.Logging;
using Common.Logging.Configuration;

namespace Authentic.Logging
{
    /// <summary>
    ///  This Common Logging adapter class creates AuthenticLogger instances
    ///  configured from the adapter properties.
    /// </summary>
    public class AuthenticLoggerFactoryAdapter : AbstractCachingLoggerFactoryAdapter
    {
        /// <summary>
        /// Sole Constructor
        /// </summary>
        /// <param name="properties"></param>
        public AuthenticLoggerFactoryAdapter(NameValueCollection properties)
            :
            base(false)
        {
            // TryParseEnum and TryParse return their first argument when the value is missing or
            // invalid, so a maxFileSize of "abc" gives 2000000.
            this.Level = ArgUtils.TryParseEnum(LogLevel.All, ArgUtils.GetValue(properties, "level"));
            this.ShowLevel = ArgUtils.TryParse(true, ArgUtils.GetValue(properties, "showLevel"));
            this.ShowLogName = ArgUtils.TryParse(true, ArgUtils.GetValue(properties, "showLogName"));
            this.ShowDataTime = ArgUtils.TryParse(true, ArgUtils.GetValue(properties, "showDataTime"));
            // Defaults differ from AuthenticLogger's own, including a space instead of a dot
            // before ffff; ReadTraceFile parses timestamps only with the format they were written
            // in.
            this.DateTimeFormat = ArgUtils.GetValue(properties, "dateTimeFormat", "dd/MM/yyyy HH:mm:ss ffff");
            this.NomAppliTrace = ArgUtils.GetValue(properties, "nomAppliTrace", "Authentic.Logging");
            this.RepertoireTrace = ArgUtils.GetValue(properties, "repertoireTrace", @"C:\Pelvimex\Authentic\Journaux\");
            this.NomFichierTrace = ArgUtils.GetValue(properties, "nomFichierTrace", @"Authentic.Logging.txt");
            this.MaxFileSize = ArgUtils.TryParse(2000000, ArgUtils.GetValue(properties, "maxFileSize"));
            this.NbTraceFile = ArgUtils.TryParse(20, ArgUtils.GetValue(properties, "nbTraceFile"));
        }
        //properties
        public LogLevel Level { get; }
        public bool ShowLevel { get; }
        public bool ShowLogName { get; }
        public bool ShowDataTime { get; }
        public string DateTimeFormat { get; }
        public string NomAppliTrace { get; }
        public string RepertoireTrace { get; }
        public string NomFichierTrace { get; }
        public int MaxFileSize { get; }
        public int NbTraceFile { get; }

        /// <summary>
        /// Each logger gets its own copy of the settings, so changing one logger's properties later
        /// leaves the others unchanged.
        /// </summary>
        protected override Common.Logging.ILog CreateLogger(string loggerName)
        {
            AuthenticLogger logger = new AuthenticLogger(loggerName);
            logger.Level = this.Level;
            logger.ShowLevel = this.ShowLevel;
            logger.ShowLogName = this.ShowLogName;
            logger.ShowDataTime = this.ShowDataTime;
            logger.DateTimeFormat = this.DateTimeFormat;
            logger.NomAppliTrace = this.NomAppliTrace;
            logger.RepertoireTrace = this.RepertoireTrace;
            logger.NomFichierTrace = this.NomFichierTrace;
            logger.MaxFileSize = this.MaxFileSize;
            logger.NbTraceFile = this.NbTraceFile;
            return logger;
        }
    }
}
