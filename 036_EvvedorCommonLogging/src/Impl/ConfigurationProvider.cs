/*
 * Lazily builds one shared Enterprise Library LogWriter from the running application's own
 * configuration file and hands it out. GetLogWriter creates the writer under a lock on first use.
 * If creation throws, the error goes to the Windows event log and null is returned, so callers
 * must cope with a missing writer.
 */
using System;
using System.Diagnostics;
using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;
using Microsoft.Practices.EnterpriseLibrary.Logging;

namespace Evvedor.Common.Logging.Impl
{
    public static class ConfigurationProvider
    {
        private static readonly FileConfigurationSource
            ConfigurationSource = new FileConfigurationSource(ConfigPath);

        private static readonly object LogWriterLock = new object();

        private static LogWriter logWriter;

        private static string ConfigPath => AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;

        public static LogWriter GetLogWriter()
        {
            if (logWriter == null)
                lock (LogWriterLock)
                {
                    // Checked again inside the lock so that two threads that both saw null do not
                    // each build a writer.
                    if (logWriter != null) return logWriter;
                    try
                    {
                        logWriter = new LogWriterFactory(ConfigurationSource).Create();
                    }
                    catch (Exception exception)
                    {
                        // On failure logWriter stays null, so the next call tries to create the
                        // writer again.
                        var eventLog = new EventLog
                        {
                            Source = "JALBERIOLicenseService"
                        };
                        eventLog.WriteEntry(
                            string.Format(
                                "Missing or corrupt data for the Contoso Building Systems local licensing service (JALBERIOLicenseService). REINSTALL Software Activation Manager or licensable software.\nError: {0}",
                                exception.Message), EventLogEntryType.Error, 1001);
                    }
                }

            return logWriter;
        }
    }
}
