/*
 * Picks one process-wide ILog by operating system and hands it out through getInstance. It also
 * maps System.Diagnostics TraceLevel values onto Level.
 */
using SolreTra.GarvevexIII.Diagnostics;
using System.Runtime.InteropServices;
using System.Diagnostics;

namespace SolreTra.Garvevex.Logging
{
    public class LogFactory
    {
        private static ILog instancelog;

        private LogFactory()
        { }
        /// <summary>
        /// The static constructor runs once, before first use, so every getInstance call returns
        /// the same object: LinuxLogging on Linux, and WindowLogging on any other platform.
        /// </summary>
        static LogFactory()
        {
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
            {
                instancelog = new LinuxLogging();
            }
            else
            {
                instancelog = new WindowLogging();
            }
        }

        public static ILog getInstance()
        {
            return instancelog;
        }

        /// <summary>
        /// Converts .NET tracing levels to GarvevexIII logging levels.
        /// </summary>
        /// <param name="msgLevel"></param>
        /// <returns></returns>
        public static Logging.Level ConvertTrace(System.Diagnostics.TraceLevel msgLevel)
        {
            // Starts at Off, so any TraceLevel value outside the listed cases also returns Off.
            // For example, TraceLevel.Warning becomes Level.Warning, and WindowLogging writes
            // nothing when the result is Off.
            Logging.Level level = Logging.Level.Off;
            switch (msgLevel)
            {
                case TraceLevel.Error:
                    level = Logging.Level.Error;
                    break;
                case TraceLevel.Warning:
                    level = Logging.Level.Warning;
                    break;
                case TraceLevel.Info:
                    level = Logging.Level.Info;
                    break;
                case TraceLevel.Verbose:
                    level = Logging.Level.Verbose;
                    break;
                case TraceLevel.Off:
                    level = Logging.Level.Off;
                    break;
            }

            return level;

        }

    }
}
