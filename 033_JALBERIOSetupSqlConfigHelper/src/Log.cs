/*
 * Writes each message to the console and then to a file chosen at construction. The warning and
 * error variants only add a prefix and then call the same method.
 */
using System;
using System.IO;

namespace JALBERIO.Setup.SqlConfigHelper
{
    public class Log
    {
        private string logFile;
        public Log(string logFile)
        {
            this.logFile = logFile;
        }

        public void LogMessage(string message)
        {
            Console.WriteLine(message);
            try
            {
                // The first message creates the file and later ones append to it. Any I/O
                // exception, such as one from an unwritable path, is printed to the console and
                // swallowed, so a logging failure does not end the run.
                if (File.Exists(this.logFile))
                {
                    File.AppendAllText(this.logFile, message + Environment.NewLine);
                }
                else
                {
                    File.WriteAllText(this.logFile, message + Environment.NewLine);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
        }

        public void LogWarning(string message)
        {
            this.LogMessage("WARNING - " + message);
        }

        public void LogError(string message)
        {
            this.LogMessage("ERROR - " + message);
        }
    }
}
