/*
 * Wraps a log4net logger and turns each Level into the matching log4net call and enablement check.
 */
using log4net;

namespace SolreTra.Garvevex.Logging
{
    /// <summary>
    /// Maps the five levels onto log4net; enablement comes entirely from the log4net configuration.
    /// </summary>
    public class LinuxLogging : BaseLog
    {
        private readonly log4net.ILog log4Net;
        public LinuxLogging()
        {
            // Because GetType() gives the runtime type, a subclass gets a logger named after
            // itself, which log4net configuration can target separately.
            log4Net = LogManager.GetLogger(GetType());            
        }

        public override void Write(Level level, string message)
        {
            // Verbose maps to Debug and Catastrophic maps to Fatal. Any value without a case, such
            // as Off, falls through the switch and is dropped without output.
            switch (level)
            {
                case Level.Verbose:
                    log4Net.Debug(message);
                    break;
                case Level.Info:
                    log4Net.Info(message);
                    break;
                case Level.Warning:
                    log4Net.Warn(message);
                    break;
                case Level.Error:
                    log4Net.Error(message);
                    break;
                case Level.Catastrophic:
                    log4Net.Fatal(message);
                    break;
            }
        }

        public override bool IsEnabled(Level level)
        {
            switch (level)
            {
                case Level.Catastrophic:
                    return log4Net.IsFatalEnabled;
                case Level.Error:
                    return log4Net.IsErrorEnabled;
                case Level.Warning:
                    return log4Net.IsWarnEnabled;
                case Level.Info:
                    return log4Net.IsInfoEnabled;
                case Level.Verbose:
                    return log4Net.IsDebugEnabled;
            }
            // Reached for Off or any other value without a case, so those levels are never
            // reported as enabled.
            return false;
        }
    }
}
