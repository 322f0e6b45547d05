namespace SolreTra.GarvevexIII.Diagnostics {
    using System;
    using System.Diagnostics;

    /// <summary>
    /// Creates a TraceSwitch that is visible to all managed code in the same process
    /// Very 'C', but makes it easy to switch trace levels for different categories while debugging
    /// No allocations; switched based on enum.
    /// Allocate all instances during class constructors.
    /// </summary>
    public class SharedTraceSwitch {
        /// <summary>
        /// One slot per SwitchId value; the enum values are used directly as indexes, so the enum
        /// must stay within 0..19 in the order filled below.
        /// </summary>
        private static readonly TraceLevel[] levels = new TraceLevel[20];

        /// <summary>
        /// Reads each switch's configured level once, at type load, keyed by the enum name; after
        /// this the levels live only in the array and a configuration change is not seen again.
        /// </summary>
        static SharedTraceSwitch() {
            // The same local is reused for each switch; only its Level is kept, so no TraceSwitch
            // outlives this constructor.
            TraceSwitch TS;
            TS = new TraceSwitch(SwitchId.AuditTrails.ToString(), null);
            levels[0] = TS.Level;
            TS = new TraceSwitch(SwitchId.DeviceServices.ToString(), null);
            levels[1] = TS.Level;
            TS = new TraceSwitch(SwitchId.EventManagement.ToString(), null);
            levels[2] = TS.Level;
            TS = new TraceSwitch(SwitchId.General.ToString(), null);
            levels[3] = TS.Level;
            TS = new TraceSwitch(SwitchId.GenericItemTrace.ToString(), null);
            levels[4] = TS.Level;
            TS = new TraceSwitch(SwitchId.HistoricalData.ToString(), null);
            levels[5] = TS.Level;
            TS = new TraceSwitch(SwitchId.MceCallbackFramework.ToString(), null);
            levels[6] = TS.Level;
            TS = new TraceSwitch(SwitchId.MessagingServices.ToString(), null);
            levels[7] = TS.Level;
            TS = new TraceSwitch(SwitchId.Metahost.ToString(), null);
            levels[8] = TS.Level;
            TS = new TraceSwitch(SwitchId.Security.ToString(), null);
            levels[9] = TS.Level;
            TS = new TraceSwitch(SwitchId.SiteServices.ToString(), null);
            levels[10] = TS.Level;
            TS = new TraceSwitch(SwitchId.SiteWideDeviceListServer.ToString(), null);
            levels[11] = TS.Level;
            TS = new TraceSwitch(SwitchId.ActiveDirectory.ToString(), null);
            levels[12] = TS.Level;
            TS = new TraceSwitch(SwitchId.WebServices.ToString(), null);
            levels[13] = TS.Level;
            TS = new TraceSwitch(SwitchId.NavTreeCacheDB.ToString(), null);
            levels[14] = TS.Level;
            TS = new TraceSwitch(SwitchId.CovMonitorDB.ToString(), null);
            levels[15] = TS.Level;
            TS = new TraceSwitch(SwitchId.TailoredSummaryManager.ToString(), null);
            levels[16] = TS.Level;
            TS = new TraceSwitch(SwitchId.EventSync.ToString(), null);
            levels[17] = TS.Level;
            TS = new TraceSwitch(SwitchId.AuditSync.ToString(), null);
            levels[18] = TS.Level;
            TS = new TraceSwitch(SwitchId.Queueing.ToString(), null);
            levels[19] = TS.Level;
        }

        /// <summary>
        /// Use this constructor for efficiency if you're going to set the value by switch id
        /// Programming errors will throw an exception.
        /// This is a class instead of a static because we want to know which SwitchId is tracing
        /// </summary>
        public SharedTraceSwitch(SwitchId displayName) {
            // Guards only the upper bound; a negative cast value passes here and fails later with
            // IndexOutOfRangeException on first Level access.
            if ((int)displayName >= 20) {
                throw new ArgumentOutOfRangeException();
            }
            levelsIndex = (int)displayName;
            SwitchId = displayName;
        }

        private readonly int levelsIndex;
        /// <summary>
        /// Reads and writes the shared slot, so setting Level on one instance changes it for every
        /// instance with the same SwitchId across the process.
        /// </summary>
        public TraceLevel Level {
            get {
                return levels[levelsIndex];
            }
            set {
                levels[levelsIndex] = value;
            }
        }

        public SwitchId SwitchId { get; private set; }

        #region Convenience Methods
        /// <summary>
        /// Determines whether trace level is Verbose.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if trace level is Verbose; otherwise, <c>false</c>.
        /// </value>
        public bool TraceVerbose {
            // Verbose is the highest TraceLevel, so equality and ">=" give the same answer here.
            get { return Level == TraceLevel.Verbose; }
        }

        /// <summary>
        /// Determines whether trace level is Info or higher.
        /// </summary>
        /// <value>	<c>true</c> if trace level is Info; otherwise, <c>false</c>.
        /// </value>
        public bool TraceInfo {
            // TraceLevel rises Off=0, Error=1, Warning=2, Info=3, Verbose=4, so Info is true at
            // Info or Verbose.
            get { return Level >= TraceLevel.Info; }
        }

        /// <summary>
        /// Determines whether trace level is Warning or higher.
        /// </summary>
        /// <value>	<c>true</c> if trace level is Warning; otherwise, <c>false</c>.
        /// </value>
        public bool TraceWarning {
            get { return Level >= TraceLevel.Warning; }
        }

        /// <summary>
        /// Determines whether trace level is Error or higher.
        /// </summary>
        /// <value>	<c>true</c> if trace level is Error; otherwise, <c>false</c>.
        /// </value>
        public bool TraceError {
            get { return Level >= TraceLevel.Error; }
        }
        #endregion

        /// <summary>
        /// Does no range check of its own; an id of 20 or more throws IndexOutOfRangeException
        /// rather than ArgumentOutOfRangeException.
        /// </summary>
        public static void SetLevel(SwitchId switchId, TraceLevel level) {
            levels[(int)switchId] = level;
        }

        /// <summary>
        /// The name must match exactly and is case-sensitive; an unknown or null name throws
        /// ArgumentException from StringToEnum.
        /// </summary>
        public static void SetLevel(string switchName, TraceLevel level) {
            SetLevel(StringToEnum(switchName), level);
        }

        /// <summary>
        /// Must list every SwitchId; a member added to the enum but not here cannot be set by name.
        /// </summary>
        private static SwitchId StringToEnum(string displayName) {
            switch (displayName) {
                case "AuditTrails": return SwitchId.AuditTrails;
                case "DeviceServices": return SwitchId.DeviceServices;
                case "EventManagement": return SwitchId.EventManagement;
                case "General": return SwitchId.General;
                case "GenericItemTrace": return SwitchId.GenericItemTrace;
                case "HistoricalData": return SwitchId.HistoricalData;
                case "MceCallbackFramework": return SwitchId.MceCallbackFramework;
                case "MessagingServices": return SwitchId.MessagingServices;
                case "Metahost": return SwitchId.Metahost;
                case "Security": return SwitchId.Security;
                case "SiteServices": return SwitchId.SiteServices;
                case "SiteWideDeviceListServer": return SwitchId.SiteWideDeviceListServer;
                case "ActiveDirectory": return SwitchId.ActiveDirectory;
                case "WebServices": return SwitchId.WebServices;
                case "NavTreeCacheDB": return SwitchId.NavTreeCacheDB;
                case "CovMonitorDB": return SwitchId.CovMonitorDB;
                case "TailoredSummaryManager": return SwitchId.TailoredSummaryManager;
                case "EventSync": return SwitchId.EventSync;
                case "AuditSync": return SwitchId.AuditSync;
                case "Queueing": return SwitchId.Queueing;
                default:
                    throw new ArgumentException(
                        "We don't have a SharedTraceSwitch named: " + displayName +
                        ". Update SharedTraceSwitch.cs to add a new one.", "displayName");
            }
        }

        /// <summary>
        /// Same unchecked indexing as SetLevel; it reads the live value, including changes made
        /// through any instance.
        /// </summary>
        public static TraceLevel GetLevel(SwitchId switchId) {
            int switchAsInt = (int)switchId;
            return levels[switchAsInt];
        }
    }
}
