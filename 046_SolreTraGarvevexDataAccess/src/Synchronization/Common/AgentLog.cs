using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    /// <summary>
    /// Trace/Error data generated from the system is stored and written to a file
    /// </summary>
    internal class AgentLog
    {
        #region Private Methods

        private static TraceSwitch traceSwitch;

        // Represents the Stream to which the trace output is written to.
        private static StreamWriter traceWriter;

        // Represents the Stream to which the Upload to CAF history is written to.
        private static StreamWriter historyWriter;
        private static string tracefile;
        private static FileInfo TraceFile;

        // Held while an entry is written, as the writer itself is replaced for each entry.
        private static readonly object traceLock = new object();

        // Held while a history line is written, as the writer is opened, closed and nulled for each line.
        private static readonly object historyLock = new object();

        static AgentLog()
        {
            InitializeAgentLog();
        }

        private static void InitializeAgentLog()
        {
            Type type = typeof(AgentLog);
            try
            {
                // If another thread holds the lock, this one waits for it and then returns without
                // initializing, relying on the other thread's work.
                if (Monitor.TryEnter(type) == false)
                {
                    Monitor.Enter(type);
                    return;
                }

                bool error = true;

                try
                {
                    // check if tracing is enabled
                    if (Configuration.TracingEnabled == true)
                    {
                        // check if the trace file exists
                        if (Directory.Exists(Configuration.TracePath) == false)
                        {
                            Directory.CreateDirectory(Configuration.TracePath);
                        }

                        // read the file path
                        string file = Configuration.TraceFile;

                        if (!string.IsNullOrEmpty(file))
                        {
                            string switchName = Configuration.TraceSwitchName;
                            if (!string.IsNullOrEmpty(switchName))
                            {
                                traceSwitch = new TraceSwitch(
                                    switchName,
                                    Configuration.TraceSwitchDescription);
                                traceSwitch.Level = Configuration.AgentTraceLevel;

                                // Check if the file size has gone beyond max size
                                TraceFile = CreateFileInfo(file);
                                // A log larger than the size limit is moved to a ".old" file and a
                                // new one is started.
                                if (TraceFile != null
                                    && TraceFile.Exists
                                    && TraceFile.Length > Configuration.MaxLogFileSize)
                                {
                                    // need to rename the old file
                                    string oldTraceFile = file + ".old";

                                    try
                                    {
                                        var old = new FileInfo(oldTraceFile);

                                        if (old.Exists)
                                        {
                                            old.Delete();
                                        }

                                        TraceFile.MoveTo(oldTraceFile);
                                    }
                                    catch
                                    {
                                        // It is ok
                                    }

                                    // clear the stream
                                    TraceFile = CreateFileInfo(file);
                                }

                                // Create the stream if we know that file exists
                                if (TraceFile != null)
                                {
                                    FileStream fs = null;
                                    try
                                    {
                                        fs = TraceFile.Open(FileMode.Append, FileAccess.Write, FileShare.ReadWrite);
                                    }
                                    catch
                                    {
                                        // maybe some one is writing to this file at
                                        // the moment, then create a new file and start writing to it
                                        try
                                        {
                                            // If the log file cannot be opened, a timestamped file
                                            // next to it is used instead.
                                            TraceFile = new FileInfo(GetCurrentDateTimeFileName(file));
                                            fs = TraceFile.Open(FileMode.Append, FileAccess.Write, FileShare.ReadWrite);
                                        }
                                        catch
                                        {
                                        }
                                    }

                                    if (fs != null)
                                    {
                                        traceWriter = new StreamWriter(fs);
                                        tracefile = file;
                                        error = false; // everything went fine
                                    }
                                }
                            }
                        }
                    }
                }
                catch (IOException)
                {
                    // trace output is written even if an exception occurs
                }
                catch (ArgumentException)
                {
                    // it is ok if traceFile is invalid
                    // tracing is disabled
                }

                // check for error
                if (error == true)
                {
                    // make the stream null; important
                    traceSwitch = null;
                    traceWriter = null;
                }
            }
            finally
            {
                Monitor.Exit(type);
            }
        }

        private static FileInfo CreateFileInfo(string filePath)
        {
            try
            {
                return new FileInfo(filePath);
            }
            catch
            {
                // it is ok if failure
                try
                {
                    return new FileInfo(GetCurrentDateTimeFileName(filePath));
                }
                catch
                {
                    return null;
                }
            }
        }

        private static string GetCurrentDateTimeFileName(string filePath)
        {
            // Assumes the path has a dot; without one, LastIndexOf gives -1, the first Substring
            // returns the whole path and the second throws.
            string fileExt = filePath.Substring(filePath.LastIndexOf('.') + 1);
            string file = filePath.Substring(0, filePath.LastIndexOf('.'));

            return string.Format(@"{0} {1:yyyyMMddHHmmss}.{2}", file, DateTime.Now, fileExt);
        }

        internal static void WriteError(string message)
        {
            WriteError(string.Empty, string.Empty, message);
        }

        internal static void WriteError(Type type, string methodName, string message)
        {
            WriteError(type.Name, methodName, message);
        }

        internal static void WriteError(string className, string methodName, string message)
        {
            WriteLog(TraceLevel.Error, className, methodName, message);
        }

        internal static void WriteInfo(string className, string methodName, string message)
        {
            WriteLog(TraceLevel.Info, className, methodName, message);
        }

        internal static void WriteWarning(string message)
        {
            WriteWarning(string.Empty, string.Empty, message);
        }

        internal static void WriteWarning(string className, string methodName, string message)
        {
            WriteLog(TraceLevel.Warning, className, methodName, message);
        }

        internal static void WriteTrace(string message)
        {
            WriteTrace(string.Empty, string.Empty, message);
        }

        internal static void WriteTrace(Type type, string methodName, string message)
        {
            WriteTrace(type.Name, methodName, message);
        }

        internal static void WriteTrace(string className, string methodName, string message)
        {
            WriteLog(TraceLevel.Verbose, className, methodName, message);
        }

        private static void WriteLog(TraceLevel level, string className, string methodName, string message)
        {
            try
            {
                // A change in the configured trace file name starts a new initialization before
                // the entry is written.
                if (tracefile != Configuration.TraceFile)
                {
                    InitializeAgentLog();
                }

                StringBuilder logMessage = new StringBuilder();

                logMessage.AppendFormat("{0} : ({1})", DateTime.Now.ToString(CultureInfo.CurrentUICulture), level.ToString());
                logMessage.AppendFormat(" {0}.{1} - '{2}'", className, methodName, message);

                if (traceWriter != null && level <= traceSwitch.Level)
                {
                    lock (traceLock)
                    {
                        // The file is reopened and closed for each entry, so it is not held open
                        // between writes.
                        traceWriter = new StreamWriter(TraceFile.Open(FileMode.Append, FileAccess.Write, FileShare.ReadWrite));
                        traceWriter.WriteLine(logMessage.ToString());
                        traceWriter.Flush();
                        traceWriter.Close();
                    }
                }
            }
            catch (Exception)
            {
                // Logging is not fatal error. System should not stop because of this if exception occurs
            }
        }

        internal static void WriteHistory(string message)
        {
            try
            {
                // The history file is opened, written once and closed for each call, so every call
                // reopens it.
                lock (historyLock)
                {
                    if (historyWriter == null)
                    {
                        initializeHistoryLog();
                    }

                    historyWriter.WriteLine(message);
                    historyWriter.Flush();
                    historyWriter.Close();
                    historyWriter = null;
                }
            }
            catch (Exception ex)
            {
                WriteError(string.Format(CultureInfo.CurrentUICulture, "Unable to log history information. Additional Info: {0}", ex.Message));
            }
        }

        private static void initializeHistoryLog()
        {
            Type type = typeof(AgentLog);
            try
            {
                // A thread that has to wait (InitializeAgentLog holds the same lock) still opens
                // the history file once it has the lock.
                if (Monitor.TryEnter(type) == false)
                {
                    Monitor.Enter(type);
                }

                string file = string.Format(
                                            CultureInfo.CurrentUICulture,
                                            "{0}{1}HistoryLog.txt",
                                            Configuration.TracePath,
                                            Path.DirectorySeparatorChar);

                // The header row is written only when the file is new.
                if (File.Exists(file) == false)
                {
                    historyWriter = File.CreateText(file);
                    string fileHeader = string.Format(
                        CultureInfo.CurrentUICulture,
                        "{0:-20}\t{1:-20}\t{2:-20}\t{3:-20}\t{4:-20}\t{5:-20}\t{6:-20}\t{7:-20}\t{8:-20}\t{9:-20}",
                        "ModelName",
                        "Network Number",
                        "Mac Address",
                        "%Complete",
                        "Operation Type",
                        "State",
                        "Total time hh:mm:ss",
                        "Operation Status",
                        "Start Time",
                        "End Time");
                    historyWriter.WriteLine(fileHeader);
                }
                else
                {
                    historyWriter = File.AppendText(file);
                }
            }
            finally
            {
                Monitor.Exit(type);
            }
        }

        #endregion
    }
}
