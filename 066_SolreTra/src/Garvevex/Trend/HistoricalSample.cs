using System;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Container for a single trend sample
    /// </summary>
    public class HistoricalSample
    {
        /// <summary>
        /// Trend sample date and time, in UTC
        /// </summary>
        public DateTime SampleTimeStampUtc { get; private set; }

        /// <summary>
        /// Trend sample value
        /// </summary>
        public double Value { get; private set; }

        /// <summary>
        /// Trend sample status
        /// </summary>
        public int Status { get; private set; }

        /// <summary>
        /// The timestamp stays at DateTime.MinValue and the value and status stay at zero, since
        /// the setters are private.
        /// </summary>
        public HistoricalSample()
        {
        }

        public HistoricalSample( DateTime sampleTimeStampUtc, double value, int status )
        {
            // Stored as given; the DateTime Kind is not checked or converted here, even though
            // this property is described as UTC.
            SampleTimeStampUtc = sampleTimeStampUtc;
            Value = value;
            Status = status;
        }
    }
}
