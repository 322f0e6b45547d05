using System;

namespace SolreTra.Garvevex.NotificationAndCollection.AuditTrails.RepositoryView
{
    /// <summary>
    /// Filter for Audit with all the applicable parameters to be used in query
    /// </summary>
    public class AuditMonthFilter
    {
        /// <summary>
        /// Gets the start date time.
        /// </summary>
        public DateTime StartDateTime { get; private set; }

        /// <summary>
        /// Gets the end date time.
        /// </summary>
        public DateTime EndDateTime { get; private set; }
        
        /// <summary>
        /// Gets the FQR XML.
        /// </summary>
        public string FqrXml { get; private set; }

        /// <summary>
        /// Gets a value indicating whether [include non discarded audit].
        /// </summary>
        public bool IncludeNonDiscardedAudit { get; private set; }

        /// <summary>
        /// Gets a value indicating whether [include discarded audit].
        /// </summary>
        public bool IncludeDiscardedAudit { get; private set; }

        /// <summary>
        /// UTC time offset.
        /// </summary>
        public float UtcOffset { get; private set; } 


        /// <summary>
        /// Initializes a new instance of the <see cref="AuditMonthFilter"/> class.
        /// </summary>
        public AuditMonthFilter()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditMonthFilter"/> class.
        /// </summary>
        /// <param name="startDateTime">The start date time.</param>
        /// <param name="endDateTime">The end date time.</param>
        /// <param name="itemReferenceFqrs">The item reference FQRS.</param>
        /// <param name="includeNonDiscardedAudit">if set to <c>true</c> [include active audit].</param>
        /// <param name="includeDiscardedAudit">if set to <c>true</c> [include deleted audit].</param>
        /// <param name="utcOffset">The UTC time offset.</param>
        public AuditMonthFilter(DateTime startDateTime, DateTime endDateTime, string itemReferenceFqrs,
            bool includeNonDiscardedAudit, bool includeDiscardedAudit, float utcOffset)
        {
            // The string passed as itemReferenceFqrs is stored as FqrXml; properties have private
            // setters, so values are fixed after construction except through the parameterless
            // constructor, which leaves them at their defaults.
            this.Initialize(startDateTime, endDateTime, itemReferenceFqrs, includeNonDiscardedAudit,
                            includeDiscardedAudit, utcOffset);
        }


        /// <summary>
        /// Initializes the specified start date time.
        /// </summary>
        /// <param name="startDateTime">The start date time.</param>
        /// <param name="endDateTime">The end date time.</param>
        /// <param name="itemReferenceFqrs">The item reference FQRS.</param>
        /// <param name="includeNonDiscardedAudit">if set to <c>true</c> [include non discarded audit].</param>
        /// <param name="includeDiscardedAudit">if set to <c>true</c> [include deleted audit].</param>
        /// <param name="utcTimeOffset">The UTC time offset.</param>
        void Initialize(DateTime startDateTime, DateTime endDateTime, string itemReferenceFqrs, 
            bool includeNonDiscardedAudit, bool includeDiscardedAudit, float utcTimeOffset)
        {
            // UtcOffset is a float, which allows fractional-hour offsets to be carried without
            // rounding.
            this.StartDateTime = startDateTime;
            this.EndDateTime = endDateTime;
            this.FqrXml = itemReferenceFqrs;
            this.IncludeNonDiscardedAudit = includeNonDiscardedAudit;
            this.IncludeDiscardedAudit = includeDiscardedAudit;
            // No range check is made on the offset or on the order of the two dates.
            this.UtcOffset = utcTimeOffset;
        }
    }
}
