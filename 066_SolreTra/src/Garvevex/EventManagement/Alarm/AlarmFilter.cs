using System;
using System.Collections.Generic;
using System.Xml;

namespace SolreTra.Garvevex.EventManagement.Alarm
{
    /// <summary>
    /// Class holds parameters sent to the S2 list alarm method.
    /// </summary>
    public class AlarmFilter
    {
        /// <summary>
        /// Leaves every nullable member null, so the alarm window stays unbounded until
        /// StartDateTime or EndDateTime is set; PageSize and PageNumber start at zero.
        /// </summary>
        public AlarmFilter()
        {
            
        }
        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="startDateTime">Start of the alarm window.</param>
        /// <param name="endDateTime">End of the alarm window.</param>
        /// <param name="sortType">Whether to sort by datetime or priority.</param>
        /// <param name="pageSize">How many alarms to return.</param>
        /// <param name="pageNumber">Return the nth SorType starting from the newest.</param>
        /// <param name="xmlFilter">Query filter xml.</param>
        public AlarmFilter(DateTime startDateTime, DateTime endDateTime, AlarmSortType sortType,
            int pageSize, int pageNumber, IDictionary<string, string> xmlFilter, AckRequiredOption ackRequired, bool includeAcknowledgedAlarms, bool includeDiscardedAlarms,
            bool includePendingAlarms, string fqrXml, string sortColumn, string sortOrder, string userItemCategoryXml, string networkObjectsReferenceXml)
        {
            // Both dates always end up non-null on this path, so the window is bounded at both
            // ends. LastEventId, the Is* flags, the priorities and AlarmStatus are not touched
            // here and stay null unless set afterwards.
            Initialize(startDateTime, endDateTime, sortType, pageSize, pageNumber, xmlFilter, ackRequired, includeAcknowledgedAlarms, includeDiscardedAlarms,
                includePendingAlarms, fqrXml, sortColumn, sortOrder, userItemCategoryXml, networkObjectsReferenceXml);
        }
   
        /// <summary>
        /// Used to filter Alarms for their send date.
        /// </summary>
        /// <remarks>If left null then the alarms window is unbounded.</remarks>
        public DateTime? StartDateTime { get; set; }

        /// <summary>
        /// Used to filter Alarms for their send date.
        /// </summary>
        /// <remarks>If left null then the alarms window is unbounded.</remarks>
        public DateTime? EndDateTime { get; set; }

        /// <summary>
        /// The default constructor leaves this at the enum's zero value.
        /// </summary>
        public AlarmSortType SortType { get; set; }
        public int PageSize { get; set; }
        public int PageNumber { get; set; }
        /// <summary>
        /// Key/value pairs, not XML text; the dictionary is kept by reference, so later changes by
        /// the caller show through.
        /// </summary>
        public IDictionary<string, string> XmlFilter { get; set; }
        public AckRequiredOption AckRequired { get; set; }
        public bool IncludeAcknowledgedAlarms { get; set; }
        public bool IncludeDiscardedAlarms { get; set; }
        public bool IncludePendingAlarms { get; set; }
        public string FqrXml { get; set; }
        public string LastEventId { get; set; }
        public bool? IsDiscarded { get; set; }
        public bool? IsAcknowledged { get; set; }
        public bool? IsPending { get; set; }
        public string AlarmTypeXml { get; set; }
        public bool? IsAcknowledgeRequired { get; set; }
        public int? AlarmStatus { get; set; }
        public int? StartPriority { get; set; }
        public int? EndPriority { get; set; }
        public string AlarmCategoriesXml { get; set; }
        public string SpaceFqrXml { get; set; }
        public string SortColumn { get; set; }
        public string SortOrder { get; set; }
        public string UserItemCategoryXml { get; set; }
        /// <summary>
        /// Xml for List of Network objects FQR, Fqr should be nullable
        /// </summary>
        public string NetworkObjectsReferenceXml { get; set; }

        /// <summary>
        /// Subroutine to initialize member variables passed in.
        /// </summary>
        /// <param name="startDateTime">Start of the alarm window.</param>
        /// <param name="endDateTime">End of the alarm window.</param>
        /// <param name="sortType">Whether to sort by datetime or priority.</param>
        /// <param name="pageSize">How many alarms to return.</param>
        /// <param name="pageNumber">Return the nth SorType starting from the newest.</param>
        /// <param name="xmlFilter">Query filter xml.</param>
        private void Initialize(DateTime startDateTime, DateTime endDateTime, AlarmSortType sortType,
            int pageSize, int pageNumber, IDictionary<string, string> xmlFilter, AckRequiredOption ackRequired, bool includeAcknowledgedAlarms, 
            bool includeDiscardedAlarms, bool includePendingAlarms, string fqrXml, string sortColumn, string sortOrder, string userItemCategoryXml, string networkObjectsReferenceXml)
        {
            // No argument is checked here, so a start after the end, negative page values or null
            // strings are stored as given.
            StartDateTime = startDateTime;
            EndDateTime = endDateTime;
            SortType = sortType;
            PageSize = pageSize;
            PageNumber = pageNumber;            
            AckRequired = ackRequired;
            XmlFilter = xmlFilter;
            IncludeAcknowledgedAlarms = includeAcknowledgedAlarms;
            IncludeDiscardedAlarms = includeDiscardedAlarms;
            IncludePendingAlarms = includePendingAlarms;
            FqrXml = fqrXml;
            SortColumn = sortColumn;
            SortOrder = sortOrder;
            UserItemCategoryXml = userItemCategoryXml;
            NetworkObjectsReferenceXml = networkObjectsReferenceXml;
        }
    }
}
