using System;
using System.Linq;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Holds parameters used to request historical samples
    /// </summary>
    public class HistoricalSampleRequest
    {
        /// <summary>
        /// Indicates whether the point is analog (true) or discrete (false)
        /// </summary>
        public bool IsAnalog { get; private set; }

        /// <summary>
        /// Point database id
        /// </summary>
        public int PointId { get; private set; }

        /// <summary>
        /// Start record date/time
        /// </summary>
        public DateTime StartDateTime { get; private set; }

        /// <summary>
        /// End record date/time.
        /// </summary>
        public DateTime EndDateTime { get; private set; }

        /// <summary>
        /// Maximum number of records to return. Note:
        /// depending on the historical trend database provider in use, the maximum row count may
        /// be limited to a system defined value.
        /// </summary>
        public int MaxRowCount { get; private set; }

        /// <summary>
        /// Default constructor
        /// </summary>
        public HistoricalSampleRequest()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="isAnalog">true if point is analog, false for discrete</param>
        /// <param name="pointId">Point ID from the database</param>
        /// <param name="startDateTime">Start time of sample data</param>
        /// <param name="endDateTime">End time of sample data</param>
        /// <param name="rowCount">Maximum number of rows to return</param>
        public HistoricalSampleRequest( bool isAnalog, int pointId, DateTime startDateTime, DateTime endDateTime, 
        																	int rowCount )
        {
            // The values are not validated: the start time may come after the end time, and the
            // row count may be zero or negative.
            IsAnalog = isAnalog;
            PointId = pointId;
            StartDateTime = startDateTime;
            EndDateTime = endDateTime;
            // The requested maximum row count is kept as given, even though a provider may cap it
            // at a lower limit.
            MaxRowCount = rowCount;
        }
    }
}
