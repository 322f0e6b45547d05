/*
 * Holds the data-access layer's configuration as a static, process-wide table of ConfigAttribute
 * entries keyed by parameter name. The static constructor reflects over this class's public
 * properties and registers the first ConfigAttribute found on each one, so those attribute
 * declarations also list the known parameters. Callers such as CCTDataAccess.Start overwrite or
 * add entries through setProperty and then call RequiredParametersSet before reading values. Each
 * getter looks its key up again and converts the stored text on every read, to bool, int, long,
 * ushort, TraceLevel or a split list. Many path getters build on DocumentsPath, AssemblyPath,
 * RootPath or TracePath by joining parts with the platform directory separator.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Reflection;
using System.Globalization;
using SolreTra.Garvevex.DataAccess.Common;
using SolreTra.Garvevex;

namespace SolreTra.Garvevex.DataAccess
{
    /// <summary>
    /// CCT configurable parameters.  
    /// </summary>
    public class CCTConfiguration
    {
        #region Members

        /// <summary>
        /// Returned unchanged by MaxLogFileSize. It is not stored in the parameter table, so
        /// setProperty cannot alter it.
        /// </summary>
        const long maxLogFileSize = 5000000;
        /// <summary>
        /// Built once with an explicit culture name, so DefaultCulture does not follow the
        /// machine's regional settings.
        /// </summary>
        static readonly CultureInfo defaultCulture = new CultureInfo("en-US");
        /// <summary>
        /// Last segment of ToolPath, appended under DocumentsPath.
        /// </summary>
        const string toolSubDir = "Tool";

        /// <summary>
        /// Hashtable of configurable parameters and their sources.
        /// </summary>
        static readonly Hashtable AttributesMap = new Hashtable();

        /// <summary>
        /// Controls whether or not debug code executes.
        /// </summary>

        static readonly bool isDebugEnabled = true;

        /// <summary>
        /// Returned by SimpleDataTypes when no da.simpleDataTypes entry exists. Its items match the
        /// comma-separated text in that property's attribute.
        /// </summary>
        static readonly IEnumerable<string> DefaultSimpleDataTypes = new[]
            {
            "boolean", "enum", "BACoid", "unsignedByte", "date", "time", "unsignedShort", "unsignedLong", "float", "short", "long",
            "double"
            };

        #endregion

        #region Constructor

        /// <summary>
        /// Runs once before the first use of any static member, so the table is filled before any
        /// getter, setProperty or RequiredParametersSet touches it.
        /// </summary>
        static CCTConfiguration()
        {
            // Reads CCTDebug only from the current user's environment block. Process-level and
            // machine-level variables with that name are not consulted.
            string enableDebug = Environment.GetEnvironmentVariable("CCTDebug", EnvironmentVariableTarget.User);

            if (enableDebug != null)
            {
                // ToUpper makes the test case-insensitive, so true, True and TRUE all match. The
                // static readonly field may still be assigned here because this is the static
                // constructor.
                if (enableDebug.ToUpper().Equals("TRUE"))
                {
                    isDebugEnabled = true;
                }
            }

            //
            // Populate the Hashtable of configuration parameters.
            //

            // Extract configuration parameters from the config file attributes.
            PropertyInfo[] infos = (typeof(CCTConfiguration)).GetProperties();

            // GetProperties with no arguments returns public static and public instance
            // properties. Internal properties such as SimWait4MceStart and
            // CustomControlModulesPath therefore never enter the table.
            foreach (PropertyInfo info in infos)
            {
                object[] attrs = info.GetCustomAttributes(false);
                if (attrs.Length > 0)
                {
                    // Only the first attribute is examined. If it is some other attribute type,
                    // the property is skipped even when a ConfigAttribute follows it.
                    ConfigAttribute attr = attrs[0] as ConfigAttribute;
                    // The ContainsKey guard keeps the first registration when two properties
                    // declare the same name, so Hashtable.Add does not throw on a duplicate key.
                    if (attr != null && !AttributesMap.ContainsKey(attr.Name))
                    {
                        // The attribute object itself is stored, so later writes through
                        // setProperty or a property setter change the Value that every getter
                        // reads.
                        AttributesMap.Add(attr.Name, attr);
                    }
                }
            }
        }

        #endregion


        #region Configurable Properties

        /// <summary>
        /// Path to the tool folder
        /// </summary>
        public static string ToolPath
        {
            // Example: a da.DocPath of C:\Docs gives C:\Docs\Tool on Windows. This getter throws
            // whenever DocumentsPath throws.
            get { return DocumentsPath + Path.DirectorySeparatorChar + toolSubDir; }
        }

        /// <summary>
        /// Default (en-US) culture
        /// </summary>
        public static CultureInfo DefaultCulture
        {
            get { return defaultCulture; }
        }

        /// <summary>
        /// Path to assembliies needed for metadata
        /// </summary>
        [ConfigAttribute("da.AssemblyPath", "", true)]
        public static string AssemblyPath
        {
            get
            {
                // Hashtable's indexer returns null for an absent key, and the as cast yields null
                // for a value of another type, so both cases reach the exception below. The other
                // getters repeat this lookup pattern.
                var attr = AttributesMap["da.AssemblyPath"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.AssemblyPath is not set");
                }
                return attr.Value;
            }
        }

        /// <summary>
        /// Path to the documents directory.
        /// </summary>
        [ConfigAttribute("da.DocPath", "", true)]
        public static string DocumentsPath
        {
            // ToolPath, ErrorLogFile, RootPath and TracePath all call this getter, and further
            // paths build on RootPath. A missing da.DocPath entry therefore makes all of them
            // throw.
            get
            {
                var attr = AttributesMap["da.DocPath"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.DocPath is not set");
                }
                return attr.Value;

            }
        }

        /// <summary>
        /// Name of the XML file tat defines the addressing functions.
        /// </summary>
        [ConfigAttribute("da.DataSourceAddressResolution.FunctionFile", "", true)]
        public static string FunctionFile
        {
            get
            {
                var attr =
                    AttributesMap["da.DataSourceAddressResolution.FunctionFile"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.DataSourceAddressResolution.FunctionFile is not set");
                }
                // Joins the required AssemblyPath with the configured file name. For an
                // AssemblyPath of C:\Bin and a value of f.xml, the result is C:\Bin\f.xml.
                return AssemblyPath + Path.DirectorySeparatorChar + attr.Value;
            }
        }

        /// <summary>
        /// Switch indicating whether or not to go through SD when writing MS-TP addresses.
        /// </summary>
        [ConfigAttribute("da.DataSourceAddressResolution.CommunicateThruSiteDirector", "", true)]
        public static bool CommunicateThruSiteDirector
        {
            get
            {
                var attr = AttributesMap["da.DataSourceAddressResolution.CommunicateThruSiteDirector"] as ConfigAttribute;

                if (attr == null)
                {
                    throw new ApplicationException(
                        "Required Parameter da.DataSourceAddressResolution.CommunicateThruSiteDirector is not set");
                }
                // bool.Parse accepts True or False in any letter case, with surrounding
                // whitespace. It throws FormatException for anything else, including an empty
                // value.
                return bool.Parse(attr.Value);
            }
        }

        /// <summary>
        /// DataBase Name
        /// </summary>
        [ConfigAttribute("FdbDataBaseName", null, true)]
        public static string FdbDataBaseName
        {
            get
            {
                var attr = AttributesMap["FdbDataBaseName"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter FdbDataBaseName is not set");
                }
                return attr.Value;
            }
            set
            {
                // The setter does nothing when no entry exists, whereas setProperty would add a
                // new entry.
                var attr = AttributesMap["FdbDataBaseName"] as ConfigAttribute;
                if (attr != null)
                {
                    attr.Value = value;
                }
            }
        }

        /// <summary>
        /// DataBase SQL Server Host Name
        /// </summary>
        [ConfigAttribute("da.FdbServerHostname", null, true)]
        public static string FdbServerHostname
        {
            get
            {
                var attr = AttributesMap["da.FdbServerHostname"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.FdbServerHostname is not set");
                }
                return attr.Value;
            }
            set
            {
                var attr = AttributesMap["da.FdbServerHostname"] as ConfigAttribute;
                if (attr != null)
                {
                    attr.Value = value;
                }
            }
        }

        /// <summary>
        /// Database Connection Information Path.
        /// </summary>
        [ConfigAttribute("FdbConnectionInfoPath", null, true)]
        public static string FdbConnectionInfoPath
        {
            get
            {
                var attr = AttributesMap["FdbConnectionInfoPath"] as ConfigAttribute;
                if (attr == null)
                {
                    // parameter is optional
                    return null;
                }

                // Callers must handle a null result here, whereas most other string getters throw
                // or return empty text when the entry is absent.
                return attr.Value;
            }
            set
            {
                var attr = AttributesMap["FdbConnectionInfoPath"] as ConfigAttribute;
                if (attr != null)
                {
                    attr.Value = value;
                }
            }
        }

        /// <summary>
        /// Trace Level - error, warning, info, verbose.
        /// </summary>
        [ConfigAttribute("da.TraceLevel", "", true)]
        public static TraceLevel TraceLevel
        {
            get
            {
                var attr = AttributesMap["da.TraceLevel"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.TraceLevel is not set");
                }

                // Empty text skips the switch and yields Info.
                if (!string.IsNullOrEmpty(attr.Value))
                {
                    // Matching is exact text, so 4 yields Verbose, which TraceVerbose tests for,
                    // while values such as " 3" or 5 fall through to the Info return below.
                    switch (attr.Value)
                    {
                        case "0":
                            return TraceLevel.Off;
                        case "1":
                            return TraceLevel.Error;
                        case "2":
                            return TraceLevel.Warning;
                        case "3":
                            return TraceLevel.Info;
                        case "4":
                            return TraceLevel.Verbose;
                    }
                }
                return TraceLevel.Info;
            }
        }

        /// <summary>
        /// Error Log file name.
        /// </summary>
        [ConfigAttribute("da.FdbRequest.ErrorlogFile", "errorlog.txt", true)]
        public static string ErrorLogFile
        {
            get
            {
                var attr = AttributesMap["da.FdbRequest.ErrorlogFile"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.FdbRequest.ErrorlogFile is not set");
                }

                string outfile = attr.Value;

                // Example: a value of errorlog.txt with DocumentsPath C:\Docs returns
                // C:\Docs\errorlog.txt. Only an empty DocumentsPath leaves the bare file name, and
                // a missing da.DocPath entry throws before this test is reached.
                if (DocumentsPath != String.Empty)
                {
                    outfile = DocumentsPath + Path.DirectorySeparatorChar + attr.Value;
                }

                return outfile;
            }
            set
            {
                // The setter stores the value as given, and the getter prefixes DocumentsPath on
                // every read. A full path stored here is therefore prefixed again whenever
                // DocumentsPath is non-empty.
                var attr = AttributesMap["da.FdbRequest.ErrorlogFile"] as ConfigAttribute;

                if (attr != null)
                {
                    attr.Value = value;
                }
            }
        }

        /// <summary>
        /// Max size in bytes of a log file.
        /// </summary>
        public static long MaxLogFileSize
        {
            get { return maxLogFileSize; }
        }

        /// <summary>
        /// Are we tracing in detail?
        /// </summary>
        public static bool TraceVerbose
        {
            // Re-reads and re-parses da.TraceLevel on every call, so the result reflects the
            // latest value stored through setProperty.
            get { return TraceLevel == TraceLevel.Verbose; }
        }

        /// <summary>
        /// Root path for all sync agent activities.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.RootSubDir", "", true)]
        public static string RootPath
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.RootSubDir"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.RootSubDir is not set");
                }
                // Serves as the base for SerializationPath, DownloadObjectsFilePath,
                // DownloadLanguageFilePath and UploadFilePath. With DocPath C:\Docs and
                // sub-directory Sync, it is C:\Docs\Sync.
                return DocumentsPath + Path.DirectorySeparatorChar + attr.Value;
            }
        }

        /// <summary>
        /// Whether or not event log tracing is turned on.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.EventLog.Enabled", "true", true)]
        public static bool EventLogEnabled
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.EventLog.Enabled"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.EventLog.Enabled is not set");
                }
                return bool.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Machine name.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.EventLog.MachineName", ".", true)]
        public static string EventLogMachineName
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.EventLog.MachineName"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.EventLog.MachineName is not set");
                }
                return attr.Value;
            }
        }

        /// <summary>
        /// Name of the event log.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.EventLog.Name", "Application", true)]
        public static string EventLogName
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.EventLog.Name"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.EventLog.Name is not set");
                }
                return attr.Value;
            }
        }

        /// <summary>
        /// Log event source name.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.EventLog.SourceName", "SyncAgent", true)]
        public static string EventLogSourceName
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.EventLog.SourceName"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.EventLog.SourceName is not set");
                }
                return attr.Value;
            }
        }

        /// <summary>
        /// Sync agent event log trace level.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.EventLog.TraceLevel", "3", true)]
        public static TraceLevel EventLogTraceLevel
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.EventLog.TraceLevel"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.EventLog.TraceLevel is not set");
                }

                // This mapping differs from TraceLevel and AgentTraceLevel: 1 gives Info and 3
                // gives Error. As a result, the attribute's 3 and any unrecognised text both give
                // Error.
                switch (attr.Value)
                {
                    case "0":
                        return TraceLevel.Off;
                    case "1":
                        return TraceLevel.Info;
                    case "2":
                        return TraceLevel.Warning;
                    case "3":
                        return TraceLevel.Error;
                    case "4":
                        return TraceLevel.Verbose;
                    default:
                        return TraceLevel.Error;
                }
            }
        }

        /// <summary>
        /// Sync agent tracing enabled flag.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Trace.Enabled", "true", true)]
        public static bool TracingEnabled
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Trace.Enabled"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Trace.Enabled is not set");
                }
                return bool.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Sync agent trace switch description
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Trace.SwitchDescription", "Error and Information tracing for SyncAgent", true)]
        public static string TraceSwitchDescription
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Trace.SwitchDescription"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Trace.SwitchDescription is not set");
                }
                return attr.Value;
            }
        }

        /// <summary>
        /// Sync agent trace switch name
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Trace.SwitchName", "SyncAgentTraceSwitch", true)]
        public static string TraceSwitchName
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Trace.SwitchName"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Trace.SwitchName is not set");
                }
                return attr.Value;
            }
        }

        /// <summary>
        /// Sub directory for agent tracing.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Trace.SubDir", "", true)]
        public static string TracePath
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Trace.SubDir"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Trace.SubDir is not set");
                }
                // Built directly under DocumentsPath rather than under RootPath.
                return DocumentsPath + Path.DirectorySeparatorChar + attr.Value;
            }
        }

        /// <summary>
        /// Path to agent trace file.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Trace.File", "SyncAgentTrace.txt", true)]
        public static string TraceFile
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Trace.File"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Trace.File is not set");
                }
                return TracePath + Path.DirectorySeparatorChar + attr.Value;
            }
        }

        /// <summary>
        /// Sync Agent trace level.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Trace.Level", "4", true)]
        public static TraceLevel AgentTraceLevel
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Trace.Level"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Trace.Level is not set");
                }

                // Uses the same 0-4 scale as TraceLevel, but empty or unrecognised text falls back
                // to Verbose instead of Info.
                switch (attr.Value)
                {
                    case "0":
                        return TraceLevel.Off;
                    case "1":
                        return TraceLevel.Error;
                    case "2":
                        return TraceLevel.Warning;
                    case "3":
                        return TraceLevel.Info;
                    case "4":
                        return TraceLevel.Verbose;

                    default:
                        return TraceLevel.Verbose;
                }
            }
        }

        /// <summary>
        /// Sub directory for information stored between downloads.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Serialization.SubDir", "", true)]
        public static string SerializationPath
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Serialization.SubDir"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Serialization.SubDir is not set");
                }

                // Nested under RootPath, so reading it needs the da.DocPath and
                // da.SyncAgent.RootSubDir entries as well as this one.
                return RootPath + Path.DirectorySeparatorChar + attr.Value;
            }
        }

        /// <summary>
        /// Path to the file containing the serialized data.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Serialization.File", "", true)]
        public static string SerializationFile
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Serialization.File"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Serialization.File is not set");
                }
                // string.Format joins the parts the same way as the + concatenation used
                // elsewhere: SerializationPath, then the separator, then the file name.
                return string.Format("{0}{1}{2}", SerializationPath, Path.DirectorySeparatorChar, attr.Value);
            }
        }

        /// <summary>
        /// Whether or not to turn on timing in the sync agent.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Timing.Enabled", "false", true)]
        public static bool TimingEnabled
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Timing.Enabled"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Timing.Enabled is not set");
                }
                // A present but unparsable value throws, so a typo here stops the caller rather
                // than switching timing off.
                return bool.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Whether or not to download objects from the FDB.  If FALSE, CCT will run in limited functionality mode.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.DownloadObjects.UseFDB", "true", true)]
        public static bool UseFdb
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.DownloadObjects.UseFDB"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.DownloadObjects.UseFDB is not set");
                }
                return bool.Parse(attr.Value);
            }
        }

        /// <summary>
        /// File path to the downloaded object files.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.DownloadObjects.DownloadFileSubDir", "", true)]
        public static string DownloadObjectsFilePath
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.DownloadObjects.DownloadFileSubDir"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.DownloadObjects.DownloadFileSubDir is not set");
                }
                return RootPath + Path.DirectorySeparatorChar + attr.Value;
            }
        }

        /// <summary>
        /// File path to the downloaded language files.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.DownloadLanguage.DownloadFileSubDir", "", true)]
        public static string DownloadLanguageFilePath
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.DownloadLanguage.DownloadFileSubDir"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.DownloadLanguage.DownloadFileSubDir is not set");
                }
                return RootPath + Path.DirectorySeparatorChar + attr.Value;
            }
        }

        /// <summary>
        /// Amount of time to wait for the radio code attributes before continuing with the derived code download.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.DownloadRadioCode.ReadAttrTimeout", "3", false)]
        public static int DownloadRadioCodeReadAttrTimeout
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.DownloadRadioCode.ReadAttrTimeout"] as ConfigAttribute;
                if (attr == null)
                {
                    // parameter is optional.  3 seconds is the wait time
                    return 3;
                }
                // A present value that is non-numeric or out of int range throws from int.Parse.
                // The fallback to 3 covers only an absent entry.
                return int.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Value used by Site Director Agent to determine if the radio was reset and we should start the download process over.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.ZigBeeCode", "", false)]
        public static string ZigBeeCode
        {
            get
            {
            ConfigAttribute attr = AttributesMap["da.SyncAgent.ZigBeeCode"] as ConfigAttribute;
                if (attr == null)
                {
                    // parameter is optional.  
                    return "";
                }
                return attr.Value;
            }
        }

        /// <summary>
        /// Value used by Site Director Agent to determine the PAN ID.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.PANQueue", "3", false)]
        public static ushort PANQueue
        {
            get
            {
                // The fallback of 3 matches the value declared in the attribute, so an absent
                // entry and the declared value give the same result.
                var attr = AttributesMap["da.SyncAgent.PANQueue"] as ConfigAttribute;
                if (attr == null)
                {
                    // parameter is optional.  
                    return 3;
                }
                // ushort.Parse accepts 0 to 65535. A negative or larger value throws
                // OverflowException instead of being clamped.
                return ushort.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Value used by Site Director Agent to determine if wait time
        /// </summary>
        [ConfigAttribute("da.SyncAgent.PANseed", "2", false)]
        public static ushort PANseed
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.PANseed"] as ConfigAttribute;
                if (attr == null)
                {
                    // parameter is optional.  
                    return 2;
                }
                return ushort.Parse(attr.Value);
            }
        }

        /// <summary>
        /// File path to sent objects.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.Upload.UploadFileSubDir", "", true)]
        public static string UploadFilePath
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.Upload.UploadFileSubDir"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.Upload.UploadFileSubDir is not set");
                }
                return RootPath + Path.DirectorySeparatorChar + attr.Value;
            }
        }

        /// <summary>
        /// Rate to check for packages needing uploads.
        /// </summary>
        [ConfigAttribute("da.SyncAgent.TrunkTimerInterval", "5000", true)]
        public static long TrunkTimerInterval
        {
            get
            {
                var attr = AttributesMap["da.SyncAgent.TrunkTimerInterval"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.SyncAgent.TrunkTimerInterval is not set");
                }
                // Parsed as a long with no range check, so zero or negative values are passed
                // through to the caller unchanged.
                return long.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Maximum number of objects that can be sent without chunking.
        /// </summary>
        [ConfigAttribute("da.MaxObjectCount", "3000", true)]
        public static int MaxObjectCount
        {
            get
            {
                var attr = AttributesMap["da.MaxObjectCount"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.MaxObjectCount is not set");
                }
                // int.Parse uses the current culture's number format, and it throws for grouped
                // digits such as 3,000.
                return int.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Optional LME test path.
        /// </summary>
        [ConfigAttribute("da.LMETestPath", "", false)]
        public static string LMETestPath
        {
            get
            {
                var attr = AttributesMap["da.LMETestPath"] as ConfigAttribute;
                if (attr == null)
                {
                    // parameter is optional
                    return string.Empty;
                }
                return attr.Value;
            }
        }

        /// <summary>
        /// Maximum number of bacnet oids that will be sent to the MCE DB in a single bulk transfer.
        /// </summary>
        [ConfigAttribute("da.Simulation.MaxBacnetOids", "7000", true)]
        public static int SimMaxBacnetOids
        {
            get
            {
                var attr = AttributesMap["da.Simulation.MaxBacnetOids"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.Simulation.MaxBacnetOids is not set");
                }
                return int.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Maximum amount of memory used for simulation references.
        /// </summary>
        [ConfigAttribute("da.Simulation.MaxSimObjectMemory", "1300000", true)]
        public static long SimMaxObjectMemCount
        {
            get
            {
                var attr = AttributesMap["da.Simulation.MaxSimObjectMemory"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.Simulation.MaxSimObjectMemory is not set");
                }
                return long.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Maximum amount of memory to allocate to a single controller during simulation.
        /// </summary>
        [ConfigAttribute("da.Simulation.MaxControllerObjectMemory", "325000", true)]
        public static long SimMaxControllerMemCount
        {
            get
            {
                var attr = AttributesMap["da.Simulation.MaxControllerObjectMemory"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.Simulation.MaxControllerObjectMemory is not set");
                }
                return long.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Timeout value (Ticks) after which a request is assumed to be dead.
        /// </summary>
        [ConfigAttribute("da.ServiceTimeout", "60000000", true)]
        public static long ServiceTimeout
        {
            get
            {
                var attr = AttributesMap["da.ServiceTimeout"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.ServiceTimeout is not set");
                }
                // No unit conversion happens here; the caller interprets the returned number.
                return long.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Connection management interval.
        /// </summary>
        [ConfigAttribute("da.Connection.RefreshRate", "4900", true)]
        public static int ConnectionRefreshRate
        {
            get
            {
                var attr = AttributesMap["da.Connection.RefreshRate"] as ConfigAttribute;
                if (attr == null)
                {
                    throw new ApplicationException("Required Parameter da.Connection.RefreshRate is not set");
                }
                return int.Parse(attr.Value);
            }
        }

        /// <summary>
        /// Indicates if this server is a ZigBee Coordinator.
        /// </summary>
        [ConfigAttribute("da.Zigbee.Coordinator", "false", false)]
        public static bool ZigbeeCoordinator
        {
            get
            {
                var attr = AttributesMap["da.Zigbee.Coordinator"] as ConfigAttribute;
                if (attr == null)
                {
                    // An absent entry reads as false, but a present value that cannot be parsed
                    // still throws below.
                    return false;
                }
                return bool.Parse(attr.Value);
            }
        }

        /// <summary>
        /// String representing the channel mask for ZigBee.
        /// </summary>
        [ConfigAttribute("da.Zigbee.ChannelMask", "12 13 14 15 16 17 18 19 20 21 22 23 24 25", false)]
        public static string ZigbeeChannelMask
        {
            get
            {
                var attr = AttributesMap["da.Zigbee.ChannelMask"] as ConfigAttribute;
                if (attr == null)
                {
                    // Matches the attribute's declared text, so the result is the same whether or
                    // not an entry was registered.
                    return "12 13 14 15 16 17 18 19 20 21 22 23 24 25";
                }
                return attr.Value;
            }
        }

        internal static int SimWait4MceStart
        {
            get
            {
                // Read through Utility.ReadConfig from a separate configuration source rather than
                // from AttributesMap, so setProperty does not affect it. The default is given as a
                // double and the result is converted to int.
                return (int)Utility.ReadConfig("Simulation.TimeoutInSecondsForMceStart", 20d);
            }
        }

        internal static String customModulePath
        {
            get
            {
                // A relative folder name that CustomControlModulesPath combines onto a root
                // directory.
                return Utility.ReadConfig("Control.CustomModulesPath", "Custom Control Modules");
            }
        }

        /// <summary>
        /// Indicates if advanced simulation is enabled.
        /// </summary>
        [ConfigAttribute("da.advancedSimulation", "false", false)]
        public static bool AdvancedSimulation
        {
            get
            {
                var attr = AttributesMap["da.advancedSimulation"] as ConfigAttribute;
                // Short-circuit evaluation keeps bool.Parse from running when the entry is absent,
                // so an absent entry reads as false.
                return attr != null && bool.Parse(attr.Value);
            }
        }

        internal static String CustomControlModulesPath
        {
            get
            {
                String programData = Environment.GetEnvironmentVariable("ALLUSERSPROFILE");
                String appdata = Environment.GetEnvironmentVariable("APPDATA");
                // Takes the last backslash-separated segment of APPDATA. For a path ending in
                // AppData\Roaming that segment is Roaming, giving
                // ALLUSERSPROFILE\Roaming\SolreTra\GarvevexIII\CCT\UI.
                var temp = appdata.Split('\\');
                String toolRoot = programData + "\\" + temp.GetValue(temp.Length - 1) + "\\SolreTra\\GarvevexIII\\CCT\\UI";
                // If that folder is missing, the same tree directly under ALLUSERSPROFILE is tried
                // next. After that comes USERPROFILE, whose existence is not checked.
                if (!Directory.Exists(toolRoot))
                {
                    toolRoot = programData + "\\SolreTra\\GarvevexIII\\CCT\\UI";
                    if (!Directory.Exists(toolRoot))
                        toolRoot = Environment.GetEnvironmentVariable("USERPROFILE");
                }
                // Path.Combine inserts a separator between the root and the module folder. If
                // customModulePath is an absolute path, Combine returns it alone and ignores the
                // root.
                return Path.Combine(toolRoot, customModulePath);
            }
        }

        /// <summary>
        /// Compares each key's text with name using ordinal, case-sensitive equality. Because
        /// Hashtable keys are unique at most one entry can match, but the scan still visits every
        /// key.
        /// </summary>
        static public void setProperty(string name, string _value)
        {
            var found = false;
            foreach (var key in AttributesMap.Keys)
            {
                var keyStr = key.ToString();
                if (keyStr.Equals(name))
                {
                    found = true;
                    var attr = AttributesMap[key] as ConfigAttribute;
                    if (attr != null)
                    {
                        attr.Value = _value;
                    }
                }
            }
            if (!found)
            {
                // Adding after the loop keeps the Hashtable unchanged during enumeration, where an
                // Add would make the enumerator throw. The new entry is built with true as its
                // third constructor argument.
                var newConfig = new ConfigAttribute(name, _value, true);
                AttributesMap.Add(name, newConfig);
            }
        }

        static public string GetProperty(string name)
        {
            // Serves as a generic read for any name, including entries added by setProperty that
            // have no typed property. A null name makes the Hashtable indexer throw
            // ArgumentNullException.
            var attr = AttributesMap[name] as ConfigAttribute;
            if (attr == null)
            {
                throw new ApplicationException("Required Parameter " + name + " is not set");
            }
            return attr.Value;
        }

        /// <summary>
        /// Print all global debug messages.
        /// </summary>
        /// <param name="message"></param>
        /// <param name="className"></param>
        /// <param name="methodName"></param>
        static public void printDebugMessage(string message, string className, string methodName)
        {
            // Nothing is written unless the debug flag set up in the static constructor is on.
            if (isDebugEnabled)
            {
                if (string.IsNullOrEmpty(message))
                {
                    // Trace here resolves to the Trace class in this namespace, which takes
                    // precedence over System.Diagnostics.Trace imported by the using directive.
                    Trace.WriteLine(TraceLevel.Info, "Empty/null message", className, methodName);
                    return;
                }

                // Any message containing id="232" or id="233" is replaced by a fixed note instead
                // of being written in full. Both checks are plain substring matches on the raw
                // text.
                if (message.Contains(@"id=""232"""))
                {
                    Trace.WriteLine(TraceLevel.Info, @"Skipping XXX and YYY for Send Command Download", className, methodName);
                    return;
                }

                if (message.Contains(@"id=""233"""))
                {
                    Trace.WriteLine(TraceLevel.Info, @"Skipping XXX and YYY for Send Command Upload", className, methodName);
                    return;
                }

                Trace.WriteLine(TraceLevel.Info, message, className, methodName);
            }
        }

        /// <summary>
        /// Check to make sure all "required" parameters are set.
        /// </summary>
        /// <param name="errMsg"></param>
        /// <returns></returns>
        public static bool RequiredParametersSet(out string errMsg)
        {
            // The out parameter must be assigned on every path; it stays empty when the check
            // passes.
            errMsg = string.Empty;
            // Hashtable iteration order is unspecified. When several required entries are unset,
            // only the first one encountered is reported, and which one that is can vary.
            foreach (ConfigAttribute attr in AttributesMap.Values)
            {
                // A parameter is unset only when its value is null or empty. Whitespace counts as
                // set. Entries whose defaults are "", such as da.DocPath, fail until they are
                // supplied through setProperty.
                if (attr.isRequired && string.IsNullOrEmpty(attr.Value))
                {
                    errMsg = "The " + attr.Name + " is a required configuration parameter, " +
                             "but it has not been specified";
                    // The DataAccess and Start labels match the caller, CCTDataAccess.Start, which
                    // turns a false result into a failed start status.
                    Trace.WriteLine(TraceLevel.Error, errMsg, "DataAccess", "Start");
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// File path to the LoadRule xml file.
        /// </summary>
        [ConfigAttribute("da.loadRulePath", "", false)]
        public static string LoadRuleFilePath
        {
            get
            {
                var attr = AttributesMap["da.loadRulePath"] as ConfigAttribute;

                if (attr != null)
                {
                    return attr.Value;
                }
                // An absent entry gives empty text rather than an exception.
                return "";
            }
        }

        /// <summary>
        /// List of simple data types recognized by the application.
        /// </summary>
        [ConfigAttribute("da.simpleDataTypes",
            "boolean,enum,BACoid,unsignedByte,date,time,unsignedShort,unsignedLong,float,short,long,double", false)]
        public static IEnumerable<string> SimpleDataTypes
        {
            get
            {
                var attr = AttributesMap["da.simpleDataTypes"] as ConfigAttribute;
                if (attr == null)
                {
                    // Returns the shared array itself, typed as IEnumerable of string.
                    return DefaultSimpleDataTypes;
                }

                // Splits on commas without trimming, so "a, b" yields "a" and " b". An empty value
                // yields a single empty string.
                return attr.Value.Split(',');
            }
        }
        #endregion

    }
}
