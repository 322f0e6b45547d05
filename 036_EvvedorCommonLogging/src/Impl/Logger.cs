/*
 * Implements ILogger as a process-wide singleton that turns each call into a SoftMonLogEntry and
 * writes it through the LogWriter supplied by ConfigurationProvider. Instance builds the object
 * once. Its constructor registers event log sources, looks up the interactive user through the
 * Terminal Services API, and reads the info, warning, trace and entry/exit flags from app
 * settings, while the error and fatal flags are set to true. Each write method checks its flag and
 * that the writer exists, formats the text with GetMessageText, and fills the fixed-width fields
 * of the entry.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Practices.EnterpriseLibrary.Logging;
using Configuration = Evvedor.Common.Configuration;

namespace Evvedor.Common.Logging.Impl
{
    public class Logger : ILogger
    {
        #region "Fields and Constructors"

        private static readonly object LoggerLock = new object();

        /// <summary>
        /// Captured once when the type initializes, so if GetLogWriter returned null the field
        /// stays null for the whole process, which is why every write method tests it.
        /// </summary>
        private static readonly LogWriter LogWriter = ConfigurationProvider.GetLogWriter();

        private static Logger _logger;

        /// <summary>
        /// Log under which InitializeLogger registers the three event sources below.
        /// </summary>
        private const string EventLogName = "JALBERIOLicensing";

        private const string JalberioLicensingServiceEventSourceName = "LicensingService";

        private const string SamEventSourceName = "SoftwareManager";

        private const string JalberioProductUpdateServiceEventSourceName = "ProductUpdateService";

        /// <summary>
        /// WTS_INFO_CLASS value for the session's domain name, passed to
        /// WTSQuerySessionInformationW.
        /// </summary>
        private static int wtsDomainName = 7;

        /// <summary>
        /// WTS_INFO_CLASS value for the session's user name.
        /// </summary>
        private static int wtsUserName = 5;

        /// <summary>
        /// Zero is WTS_CURRENT_SERVER_HANDLE, which queries sessions on the local machine.
        /// </summary>
        private static readonly IntPtr wtsCurrentServerHandle = IntPtr.Zero;

        /// <summary>
        /// Static and filled once by SetLoggedInUserName, then copied into every entry's
        /// SoftMonUser.
        /// </summary>
        private static string loggedInUser;

        /// <summary>
        /// Double-checked lock around construction. If the constructor throws, the message goes to
        /// the event log under the executing assembly's name and null is returned, so the next call
        /// tries again.
        /// </summary>
        public static Logger Instance()
        {
            if (_logger == null)
                lock (LoggerLock)
                {
                    if (_logger == null)
                    {
                        try
                        {
                            _logger = new Logger();
                        }
                        catch (Exception exception)
                        {
                            var eventLog = new EventLog
                            {
                                Source = Assembly.GetExecutingAssembly().GetName().Name
                            };
                            eventLog.WriteEntry(
                                string.Format(
                                    "Missing or corrupt data for the Contoso Building Systems local licensing service (JALBERIOLicenseService). REINSTALL Software Activation Manager or licensable software. error message {0}",
                                    exception.Message), EventLogEntryType.Error, 1001);
                        }
                    }
                }

            return _logger;
        }

        private Logger()
        {
            InitializeLogger();
            SetLoggedInUserName();
            IsLoggingEnabled = true;
            IsInfoLogEnabled = Configuration.AppSettings.GetBoolValue("IsInfoLogEnabled", false);
            IsWarningLogEnabled = Configuration.AppSettings.GetBoolValue("IsWarningLogEnabled", false);
            IsErrorLogEnabled = true;
            IsFatalLogEnabled = true;
            IsTraceLogEnabled = Configuration.AppSettings.GetBoolValue("IsTraceLogEnabled", false);
            IsEntryExitEnabled = Configuration.AppSettings.GetBoolValue("IsEntryExitEnabled", false);
            var installedVersion = Assembly.GetExecutingAssembly().GetName();
            CurrentVersion = string.Format("{0}.{1}", installedVersion.Version.Major, installedVersion.Version.Minor);
        }

        #endregion

        #region "Public Properties"

        public string CurrentVersion { get; private set; }

        public bool IsEntryExitEnabled { get; private set; }

        public bool IsErrorLogEnabled { get; private set; }

        public bool IsFatalLogEnabled { get; private set; }

        public bool IsInfoLogEnabled { get; private set; }

        public bool IsLoggingEnabled { get; private set; }

        public bool IsPerformanceLogEnabled { get; private set; }

        public bool IsTraceLogEnabled { get; private set; }

        public bool IsTraceVerboseLogEnabled { get; private set; }

        public bool IsWarningLogEnabled { get; private set; }


        /// <summary>
        /// On success the buffer holds a pointer to a Unicode string, which is read with
        /// Marshal.PtrToStringUni.
        /// </summary>
        [DllImport("Wtsapi32.dll", EntryPoint = "WTSQuerySessionInformationW")]
        private static extern bool WTSQuerySessionInformationW([In] IntPtr serverHandle, [In] int sessionId,
         [In] int wtsInfoClass, out IntPtr buffer, out IntPtr bytesReturned);

        #endregion

        #region "Public Methods"

        /// <summary>
        /// EventId matches the numeric TraceEventType in every write method: Error is 2, Critical
        /// 1, Warning 4, Information 8 and Verbose 16. The severity text is padded to 8, so "Major"
        /// becomes "Major   ", and the reserved field is 16 spaces.
        /// </summary>
        public void Error(string eventId, string message, params object[] parameters)
        {
            if (IsErrorLogEnabled && LogWriter != null)
            {
                var logEntry = new SoftMonLogEntry
                {
                    EventId = 2,
                    SoftMonErrorNo = eventId,
                    SoftMonMsgText = GetMessageText(message, parameters),
                    SoftMonSeverity = (int) TraceEventType.Error,
                    Severity = TraceEventType.Error,
                    SoftMonSeverityText = SoftMonSeverity.Major.ToString().PadRight(8),
                    SoftMonReserved = string.Empty.PadRight(16),
                    SoftMonUser = loggedInUser,
                    Categories = new[] {Categories.Error.ToString()},
                    SoftMonVersion = CurrentVersion
                };
                LogWriter.Write(logEntry);
            }
        }

        /// <summary>
        /// Same layout as Error, with EventId 1, Critical severity, text "Fatal   " and the Fatal
        /// category.
        /// </summary>
        public void Fatal(string eventId, string message, params object[] parameters)
        {
            if (IsFatalLogEnabled && LogWriter != null)
            {
                var logEntry = new SoftMonLogEntry
                {
                    EventId = 1,
                    SoftMonErrorNo = eventId,
                    SoftMonMsgText = GetMessageText(message, parameters),
                    SoftMonSeverity = (int) TraceEventType.Critical,
                    Severity = TraceEventType.Critical,
                    SoftMonSeverityText = SoftMonSeverity.Fatal.ToString().PadRight(8),
                    SoftMonReserved = string.Empty.PadRight(16),
                    SoftMonUser = loggedInUser,
                    Categories = new[] {Categories.Fatal.ToString()},
                    SoftMonVersion = CurrentVersion
                };
                LogWriter.Write(logEntry);
            }
        }

        /// <summary>
        /// Written only when IsInfoLogEnabled is set from app settings, which defaults to false.
        /// </summary>
        public void Info(string eventId, string message, params object[] parameters)
        {
            if (IsInfoLogEnabled && LogWriter != null)
            {
                var logEntry = new SoftMonLogEntry
                {
                    EventId = 8,
                    SoftMonErrorNo = eventId,
                    SoftMonMsgText = GetMessageText(message, parameters),
                    SoftMonSeverity = (int) TraceEventType.Information,
                    Severity = TraceEventType.Information,
                    SoftMonSeverityText = SoftMonSeverity.Info.ToString().PadRight(8),
                    SoftMonReserved = string.Empty.PadRight(16),
                    SoftMonUser = loggedInUser,
                    Categories = new[] {Categories.Info.ToString()},
                    SoftMonVersion = CurrentVersion
                };
                LogWriter.Write(logEntry);
            }
        }

        /// <summary>
        /// Because Info also tests IsInfoLogEnabled, both flags must be on. The null argument makes
        /// GetMessageText skip string.Format, so braces in eventId are kept as typed;
        /// MethodLog("Load", false) logs "Exiting to Load".
        /// </summary>
        public void MethodLog(string eventId, bool isStarting = true)
        {
            if (IsEntryExitEnabled)
                Info(eventId, string.Format("{0} {1}", isStarting ? "Entering to" : "Exiting to", eventId), null);
        }

        /// <summary>
        /// Verbose severity with EventId 16, but the severity text is "Info" and the category is
        /// Debug.
        /// </summary>
        public void Trace(string eventId, string message, params object[] parameters)
        {
            if (IsTraceLogEnabled && LogWriter != null)
            {
                var logEntry = new SoftMonLogEntry
                {
                    EventId = 16,
                    SoftMonErrorNo = eventId,
                    SoftMonMsgText = GetMessageText(message, parameters),
                    SoftMonSeverity = (int) TraceEventType.Verbose,
                    Severity = TraceEventType.Verbose,
                    SoftMonSeverityText = SoftMonSeverity.Info.ToString().PadRight(8),
                    SoftMonReserved = string.Empty.PadRight(16),
                    SoftMonUser = loggedInUser,
                    Categories = new[] {Categories.Debug.ToString()},
                    SoftMonVersion = CurrentVersion
                };
                LogWriter.Write(logEntry);
            }
        }

        public void Warning(string eventId, string message, params object[] parameters)
        {
            if (IsWarningLogEnabled && LogWriter != null)
            {
                var logEntry = new SoftMonLogEntry
                {
                    EventId = 4,
                    SoftMonErrorNo = eventId,
                    SoftMonMsgText = GetMessageText(message, parameters),
                    SoftMonSeverity = (int) TraceEventType.Warning,
                    Severity = TraceEventType.Warning,
                    SoftMonSeverityText = SoftMonSeverity.Warning.ToString().PadRight(8),
                    SoftMonReserved = string.Empty.PadRight(16),
                    SoftMonUser = loggedInUser,
                    Categories = new[] {Categories.Warning.ToString()},
                    SoftMonVersion = CurrentVersion
                };
                LogWriter.Write(logEntry);
            }
        }

        #endregion

        #region "API to get logged in user"

        /// <summary>
        /// Returns early once a name is known. The session of the first process named explorer is
        /// used. If none is running, the method returns before assignment and loggedInUser stays
        /// null.
        /// </summary>
        private static void SetLoggedInUserName()
        {
            if (!string.IsNullOrEmpty(loggedInUser))
                return;

            var username = string.Empty;
            var domainName = string.Empty;

            try
            {
                var processes = Process.GetProcessesByName("explorer");
                if (processes.Length == 0)
                    return;

                IntPtr domainPtr, resultPtr;
                if (WTSQuerySessionInformationW(wtsCurrentServerHandle, processes[0].SessionId, wtsDomainName,
                    out domainPtr, out resultPtr))
                    username = Marshal.PtrToStringUni(domainPtr);

                if (WTSQuerySessionInformationW(wtsCurrentServerHandle, processes[0].SessionId, wtsUserName,
                    out domainPtr, out resultPtr))
                    domainName = Marshal.PtrToStringUni(domainPtr);
            }
            catch (Exception)
            {
                // Any exception clears both parts, which gives a lone backslash.
                username = string.Empty;
                domainName = string.Empty;
            }


            loggedInUser = username + "\\" + domainName;
        }

        #endregion

        #region Internal Methods

        /// <summary>
        /// Each "\n" becomes Environment.NewLine first. With no parameters, no formatting happens
        /// and literal braces survive. With parameters, the message must hold valid format items,
        /// or string.Format throws FormatException to the caller.
        /// </summary>
        private string GetMessageText(string message, params object[] parameters)
        {
            if (parameters == null || parameters.Length == 0)
                return message.Replace("\n", Environment.NewLine);

            return string.Format(message.Replace("\n", Environment.NewLine), parameters);
        }

        /// <summary>
        /// Creates each event source under EventLogName if it is missing. Any failure, such as
        /// lacking rights to create a source, is swallowed so that construction continues.
        /// </summary>
        private void InitializeLogger()
        {
            try
            {
                if (!EventLog.SourceExists(JalberioLicensingServiceEventSourceName))
                    EventLog.CreateEventSource(JalberioLicensingServiceEventSourceName, EventLogName);

                if (!EventLog.SourceExists(SamEventSourceName))
                    EventLog.CreateEventSource(SamEventSourceName, EventLogName);

                if (!EventLog.SourceExists(JalberioProductUpdateServiceEventSourceName))
                    EventLog.CreateEventSource(JalberioProductUpdateServiceEventSourceName, EventLogName);
            }
            catch
            {
            }
        }

        #endregion
    }
}
