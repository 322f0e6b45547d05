using System;
using System.Collections.Generic;
using SolreTra.GarvevexIII;

namespace SolreTra.Garvevex.NotificationAndCollection.AuditTrails.RepositoryView
{
    /// <summary>
    /// The filter for Audit
    /// </summary>
    public class AuditFilter
    {
        /// <summary>
        /// Gets or sets the start date time.
        /// </summary>
        public DateTime StartDateTime { get; set; }

        /// <summary>
        /// Gets or sets the end date time.
        /// </summary>
        public DateTime EndDateTime { get; set; }

        /// <summary>
        /// Gets or sets the item reference fqrs.
        /// </summary>
        public IEnumerable<string> ItemReferenceFqrs { get; set; }

        /// <summary>
        /// Gets or sets the FQR XML.
        /// </summary>
        public string XmlFilter { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [include non discarded audit].
        /// </summary>
        public bool IncludeNonDiscardedAudit { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [include discarded audit].
        /// </summary>
        public bool IncludeDiscardedAudit { get; set; }

        /// <summary>
        /// Gets or sets the max size of the items.
        /// </summary>
        /// <value>
        /// The size of the max items.
        /// </value>
        public int MaxItems { get; set; }

        /// <summary>
        /// List of action types to filter on. Null is stored as given, and nothing here
        /// distinguishes null from an empty list.
        /// </summary>
        public List<ActionTypeEnum> ActionTypeEnums { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditFilter"/> class.
        /// </summary>
        public AuditFilter()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditFilter"/> class.
        /// </summary>
        /// <param name="startDateTime">The start date time.</param>
        /// <param name="endDateTime">The end date time.</param>
        /// <param name="itemReferenceFqrs">The item reference FQR.</param>
        /// <param name="xmlFilter">The Xml filter.</param>
        /// <param name="includeNonDiscardedAudit">if set to <c>true</c> [include non discarded audit].</param>
        /// <param name="includeDiscardedAudit">if set to <c>true</c> [include discarded audit].</param>
        /// <param name="maxItems">The maximum items.</param>
        /// <param name="actionTypeEnums">List of Action Enums</param>
        public AuditFilter(DateTime startDateTime, DateTime endDateTime, IEnumerable<string> itemReferenceFqrs,
            string xmlFilter, bool includeNonDiscardedAudit, bool includeDiscardedAudit, int maxItems, List<ActionTypeEnum> actionTypeEnums)
        {
            // Values are stored as given, with no check that StartDateTime precedes EndDateTime or
            // that MaxItems is positive. The fqrs sequence is kept by reference, not copied.
            this.Initialize(startDateTime, endDateTime, itemReferenceFqrs, xmlFilter, includeNonDiscardedAudit,
                includeDiscardedAudit, maxItems, actionTypeEnums);
        }


        /// <summary>
        /// Initializes the specified start date time.
        /// </summary>
        /// <param name="startDateTime">The start date time.</param>
        /// <param name="endDateTime">The end date time.</param>
        /// <param name="itemReferenceFqrs">The item reference FQRS.</param>
        /// <param name="xmlFilter">The Xml filter.</param>
        /// <param name="includeNonDiscardedAudit">if set to <c>true</c> [include non discarded audit].</param>
        /// <param name="includeDiscardedAudit">if set to <c>true</c> [include discarded audit].</param>
        /// <param name="maxItems">The maximum items.</param>
        /// <param name="actionTypeEnums">List of Action Enums</param>
        void Initialize(DateTime startDateTime, DateTime endDateTime, IEnumerable<string> itemReferenceFqrs,
            string xmlFilter, bool includeNonDiscardedAudit, bool includeDiscardedAudit, int maxItems, List<ActionTypeEnum> actionTypeEnums)
        {
            // Plain assignment of every field, so the object reflects the arguments exactly and
            // any later validation falls to the callers.
            this.StartDateTime = startDateTime;
            this.EndDateTime = endDateTime;
            this.ItemReferenceFqrs = itemReferenceFqrs;
            this.XmlFilter = xmlFilter;
            this.IncludeNonDiscardedAudit = includeNonDiscardedAudit;
            this.IncludeDiscardedAudit = includeDiscardedAudit;
            this.MaxItems = maxItems;
            this.ActionTypeEnums = actionTypeEnums;
        }
    }
}
