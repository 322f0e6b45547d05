using System.Linq;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Holds point attribute values retrieved from the database
    /// </summary>
    public class HistorianPointInfo
    {
        /// <summary>
        /// PointID from database
        /// </summary>
        public int PointId { get; private set; }

        /// <summary>
        /// PointDataTypeID from database
        /// </summary>
        public int PointDataTypeId { get; private set; }

        /// <summary>
        /// Point time zone ID from database
        /// </summary>
        public int TimeZoneId { get; private set; }

        /// <summary>
        /// Point slice id from database
        /// </summary>
        public int PointSliceId { get; private set; }

        /// <summary>
        /// Point name from database
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Point units of measure id from database
        /// </summary>
        public int UnitOfMeasureId { get; private set; }

        /// <summary>
        /// Point enum set id from database
        /// </summary>
        public int EnumSet { get; private set; }

        /// <summary>
        /// Optional historical point name, if different than Name
        /// </summary>
        public string PointName { get; set; }

        /// <summary>
        /// Leaves every field at its default, zero or null, for code that populates the object
        /// later; the setters are private, so only PointName can be set afterwards.
        /// </summary>
        public HistorianPointInfo()
        {
        }

        /// <summary>
        /// class constructor
        /// </summary>
        public HistorianPointInfo(int pointId, int pointDataTypeId, int timeZoneId, int pointSliceId,
                                        string name, int unitOfMeasureId, int enumSet, string pointName = "")
        {
            PointId = pointId;
            PointDataTypeId = pointDataTypeId;
            TimeZoneId = timeZoneId;
            PointSliceId = pointSliceId;
            Name = name;
            UnitOfMeasureId = unitOfMeasureId;
            EnumSet = enumSet;
            // The default is an empty string, not null; an empty PointName is meant to mean no
            // separate historical name.
            PointName = pointName;
        }
    }
}
