/*
 * Holds the settings for one alarm month query: a start and end date, flags that include
 * acknowledged, discarded and pending alarms, an FQR XML string and a UTC offset. Every property
 * has a private setter, so the values are fixed once the constructor has run.
 */
using System;

namespace SolreTra.Garvevex.EventManagement.Alarm
{
    /// <summary>
    /// Class holds parameters sent to the S2 list alarm method.
    /// </summary>
    public class AlarmMonthFilter
    {
        public DateTime StartDate { get; private set; }
        public DateTime EndDate { get; private set; }
        public bool IncludeAcknowledgedAlarms { get; private set; }
        public bool IncludeDiscardedAlarms { get; private set; }
        public bool IncludePendingAlarms { get; private set; }
        public float UtcTimeOffset { get; private set; }
        public string FqrXml { get; private set; }

        /// <summary>
        /// The constructor takes the flags in the order discarded, acknowledged, pending, but
        /// Initialize expects acknowledged, pending, discarded; the call reorders them, so changing
        /// either signature must keep this mapping intact.
        /// </summary>
        public AlarmMonthFilter(DateTime startDate, DateTime endDate, bool includeDiscardedAlarm, bool includeAcknowledgedAlarm,
                                bool includePendingAlarm, string fqr, float utcOffset)
        {
            // Subroutine to initialize member variables passed in.
            Initialize(startDate, endDate, includeAcknowledgedAlarm, includePendingAlarm, includeDiscardedAlarm,
                       fqr, utcOffset);
        }

        private void Initialize(DateTime startDate, DateTime endDate, bool includeAcknowledgedAlarm, 
            bool includePendingAlarms, bool includeDiscardedAlarms, string fqr, float utcOffset)
        {
            StartDate = startDate;
            EndDate = endDate;
            IncludeAcknowledgedAlarms = includeAcknowledgedAlarm;
            IncludePendingAlarms = includePendingAlarms;
            IncludeDiscardedAlarms = includeDiscardedAlarms;
            FqrXml = fqr;
            UtcTimeOffset = utcOffset;
        }
    }
}
