/*
 * Extends the Enterprise Library LogEntry with the SoftMon fields, most of which Logger fills for
 * each call. The constructor stamps the local time and time zone and sets the application short
 * name and the app domain name as the component, so the time reflects when the entry object was
 * built. The enums hold the severity names used in SoftMonSeverityText and the category names
 * written into Categories.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Logging;

namespace Evvedor.Common.Logging.Impl
{
    public class SoftMonLogEntry : LogEntry
    {
        #region Constructors

        public SoftMonLogEntry()
        {
            // The formatted time is 19 characters and is padded to 23.
            SoftMonTimeStamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").PadRight(23);
            // Takes 9 characters from index 1 of the display name, e.g. "(UTC+01:00) ..." gives
            // "UTC+01:00".
            var zone = TimeZoneInfo.Local;
            // Mono names the zone only by its abbreviation ("UTC"): build the Windows "(UTC+01:00)" form.
            var zoneName = zone.DisplayName.StartsWith("(") ? zone.DisplayName
                : string.Format("(UTC{0}{1:hh\\:mm})", zone.BaseUtcOffset < TimeSpan.Zero ? "-" : "+", zone.BaseUtcOffset);
            SoftMonTimeZone = zoneName.Substring(1, 9).PadRight(12);
            // An empty short name becomes 16 spaces.
            SoftMonApplicationShortName = LogEntryConstants.ApplicationShortName.PadRight(16);
            SoftMonApplicationComponent = AppDomain.CurrentDomain.FriendlyName;
        }

        #endregion

        #region Public Properties

        public string SoftMonApplicationComponent { get; set; }

        public string SoftMonApplicationShortName { get; set; }

        public string SoftMonApplnSpecificData { get; set; }

        public string SoftMonErrorNo { get; set; }

        public string SoftMonMsgText { get; set; }

        public string SoftMonReserved { get; set; }

        public int SoftMonSeverity { get; set; }

        public string SoftMonSeverityText { get; set; }

        public string SoftMonTimeStamp { get; private set; }

        public string SoftMonTimeZone { get; private set; }

        public string SoftMonVersion { get; set; }

        public string SoftMonUser { get; set; }

        #endregion
    }

    public enum SoftMonSeverity
    {
        Other = 1,
        Info = 2,
        Warning = 3,
        Major = 5,
        Fatal = 7
    }

    public enum SoftMonLogLevel
    {
        None = 0,
        All = 1,
        Data = 2,
        Trace = 3
    }

    public enum Categories
    {
        Fatal = 0,
        Debug = 1,
        Info = 2,
        Error = 3,
        Warning = 4,
        Performance = 5
    }
}
