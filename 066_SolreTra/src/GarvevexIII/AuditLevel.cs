using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// This enum set is replacing the audit class. A new appellation creates the opportunity to 
    /// move from USER_ACTION = 1,SYSTEM_ERROR = 2, APPLICATION = 3,SYSTEM = 4, DIAGNOSTIC = 5 to 
    /// match where the API determines ownership of the *event* type.  In addition to the class, truncation
    /// is added for the diagnostic and application classes to distinguish what has ownership of the *action* 
    /// e.g. device or scheduling.
    /// </summary>
    /// <remarks> 
    /// The previous class "SYSTEM" seems to have been predecated on
    /// critical and marked obsolete. It will be extended with the application type value as the
    /// previous version was and will have the same disposition as it is basically a level extended
    /// with application context -- that context changed from event owner to initiator. In addition,
    /// non-critical is added. The non-critical will permit the filtering and 
    /// presentation of the events so as to be declarative of the level of impact to the user.
    /// </remarks>
    public enum AuditLevel
    {
        /// <summary>
        /// Audit Category that indicates an event where the user either acknowledged or took an action on an event.
        /// .
        /// </summary>
        USER_ACTION = 1,

        /// <summary>
        /// Audit Category that indicates a critical higher level event of which might impact a larger area of the building('s environment).           
        /// </summary>
        CRITICAL_SYSTEM_EVENT = 2,

        /// <summary>
        /// Audit Category that indicates an event that is diagnostic as related an application; such as Scheduling or Enterprise UI.
        /// and generally an event that is not solely diagnostic of a device status subsystem.
        /// </summary>
        APPLICATION = 3,

        /// <summary>
        /// Audit Category that indicates a non-critical higher level event of which might impact a larger area of the building('s environment).           
        /// </summary>
        NONCRITICAL_SYSTEM_EVENT = 4,

        /// <summary>
        /// Audit that indicates a diagnostic event as related a device status;
        /// for example, or building controller (see BC cold start). 
        /// </summary>
        DIAGNOSTIC = 5
    };
}
