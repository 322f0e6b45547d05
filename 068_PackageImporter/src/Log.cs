/*
 * Writes timestamped HTML lines to a per-run file in the temp directory. Every public method goes
 * through the private writer: plain messages get a white background, errors pink, warnings yellow.
 * Exceptions are logged with their whole inner-exception chain.
 */
using System;
using System.IO;

namespace PackageImporter
{
    public class Log
    {
        public string LogFile { get; private set; }
        public Log()
        {
            // The file name carries the start time to the second, so two runs started in the same
            // second append to the same file.
            LogFile = Path.GetTempPath() + "\\GarvevexEngineImporter_" + DateTime.Now.ToString("yyyyMMddHHmmss") + ".html";
            LogMessage("Program start");
        }

        /// <summary>
        /// Write the message to a log file in the temp directory
        /// </summary>
        private void LogMessage(string message, string color)
        {
            try
            {
                // Each entry starts with a br tag so entries appear on separate lines when the
                // file is viewed in a browser.
                string messageToLog = $"<br><span style =\"background-color: {color};\">{DateTime.Now.ToString("M-d-yyyy HH:mm:ss:fffffff")} {message}</span>" + '\n';
                if (File.Exists(LogFile))
                {
                    File.AppendAllText(LogFile, messageToLog);
                }
                else
                {
                    File.WriteAllText(LogFile, messageToLog);
                }
            }
            catch { }
        }

        public void LogMessage(string message)
        {
            LogMessage(message, "white");
        }

        public void LogException(Exception e)
        {
            LogError(String.Format("{0}: {1}", e.GetType(), e.Message));

            // If we have an inner exception, log it too
            if (e.InnerException != null)
            {
                // Recursion logs the outer exception first, so an exception wrapping two nested
                // ones produces three error lines.
                LogException(e.InnerException);
            }
        }

        public void LogError(string message)
        {
            LogMessage("ERROR - " + message, "pink");
        }

        public void LogWarning(string message)
        {
            LogMessage("WARNING - " + message, "yellow");
        }
    }
}
