/*
 * Formats a trace message, sends it to the System.Diagnostics trace listeners, echoes errors to
 * the console and appends the message to a rolling log file. The two Type overloads only take the
 * type's Name, and the Exception overloads turn the exception into text, so every call ends in the
 * string overload. That overload drops messages whose level is above Configuration.TraceLevel,
 * then writes the file under a lock on typeof(Trace), so writers in this process take turns on the
 * file.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;

using SolreTra.Garvevex.DataAccess.Util;

namespace SolreTra.Garvevex.DataAccess
{
    internal static class Trace
    {
        /// <summary>
        /// Passes only the short type name on, so the class shows without its namespace.
        /// </summary>
        internal static void WriteLine(TraceLevel traceLevel, string message, Type type, string methodName)
        {
            WriteLine(traceLevel, message, type.Name, methodName);
        }

        internal static void WriteLine(TraceLevel traceLevel, string message, string className, string methodName)
        {
            // TraceLevel runs from Off (0) to Verbose (4), and a message passes when its level is
            // at or below the configured one; with Warning configured, Info (3) returns here and
            // Error (1) goes on.
            if (traceLevel > Configuration.TraceLevel)
            {
                return;
            }

            // The brackets hold the thread's name, or its managed id when it has no name, e.g.
            // "FCAccess - [7] DataAccessBridge.Start - text".
            var messageToTrace = string.Format(
                CultureInfo.CurrentUICulture,
                "FCAccess - [{0}] {1}.{2} - {3}",
                string.IsNullOrEmpty(Thread.CurrentThread.Name) ? Thread.CurrentThread.ManagedThreadId.ToString() : Thread.CurrentThread.Name,
                className,
                methodName,
                message
            );

            var traceLevelToTrace = traceLevel.ToString();

            Utility.TraceRaw(messageToTrace, traceLevelToTrace);

            // Only errors also go to the console; lower levels reach only the trace listeners and
            // the file.
            if (traceLevel == TraceLevel.Error)
            {
                Console.WriteLine(messageToTrace);
            }

            // If the lock is not taken within 3 seconds, the file write is skipped without notice,
            // though the message has already gone to the trace listeners.
            if (Monitor.TryEnter(typeof(Trace), TimeSpan.FromSeconds(3)))
            {
                try
                {
                    var logFile = new FileInfo(Configuration.ErrorLogFile);
                    if (logFile.Exists)
                    {
                        // Rollover keeps at most one backup: a file over MaxLogFileSize is renamed
                        // with ".old" after any older backup is deleted.
                        if (logFile.Length > Configuration.MaxLogFileSize)
                        {
                            var backupFileName = Configuration.ErrorLogFile + ".old";
                            var backupFile = new FileInfo(backupFileName);
                            if (backupFile.Exists)
                            {
                                backupFile.Delete();
                            }

                            logFile.MoveTo(backupFileName);
                            // After MoveTo the FileInfo points at the backup path, so a new one is
                            // made for the live log path.
                            logFile = new FileInfo(Configuration.ErrorLogFile);
                        }
                    }
                    else
                    {
                        if (!logFile.Directory.Exists)
                        {
                            // Directory.CreateDirectory also creates directory tree,
                            // i.e. all non-existent directories on the path to the target directory 
                            Directory.CreateDirectory(logFile.Directory.FullName);
                        }
                    }

                    // Append mode creates the file if needed, and FileShare.ReadWrite lets other
                    // readers and writers keep it open meanwhile.
                    using (var streamWriter = new StreamWriter(logFile.Open(FileMode.Append, FileAccess.Write, FileShare.ReadWrite), Encoding.Default))
                    {
                        var now = DateTime.Now;
                        // Adds the milliseconds after the local date and time, since the default
                        // DateTime text stops at seconds.
                        var logHeader = string.Format(CultureInfo.CurrentUICulture, "{0} {1}", now, now.Millisecond);
                        streamWriter.WriteLine(logHeader);

                        messageToTrace = messageToTrace.Replace("\n", "\r\n");

                        streamWriter.WriteLine(messageToTrace);
                    }
                }
                catch (IOException e)
                {
                    // Failures while writing the file are traced rather than thrown, so callers
                    // never see an exception from logging.
                    if (traceLevel == TraceLevel.Error)
                    {
                        Console.WriteLine("ErrorLog.txt could not be opened because another process was using it.\n");
                        Console.WriteLine("Exception:" + e + "\n");
                    }
                    Utility.TraceRaw("ErrorLog.txt could not be opened because another process was using it.\n", "Error");
                }
                catch (Exception ex)
                {
                    var exceptionMessage = "Exception during Trace: " + ex;
                    if (traceLevel == TraceLevel.Error)
                    {
                        Console.WriteLine(exceptionMessage);
                    }
                    Utility.TraceRaw(exceptionMessage, "Error");
                }
                finally
                {
                    // Runs only when the lock was taken, which matches the TryEnter above.
                    Monitor.Exit(typeof(Trace));
                }
            }
        }

        internal static void WriteLine(TraceLevel traceLevel, Exception e, Type type, string methodName)
        {
            WriteLine(traceLevel, e, type.Name, methodName);
        }

        internal static void WriteLine(TraceLevel traceLevel, Exception e, string className, string methodName)
        {
            // The text is the exception type, a newline and the exception's ToString; the inner
            // exception is added under an "InnerException:" heading.
            var message = string.Format("{0}{1}{2}", e.GetType(), Environment.NewLine, e);
            if (e.InnerException != null)
            {
                message = string.Format("{0}{1}InnerException:{2}{3}", message, Environment.NewLine, Environment.NewLine, e.InnerException);
            }

            WriteLine(traceLevel, message, className, methodName);
        }
    }
}
