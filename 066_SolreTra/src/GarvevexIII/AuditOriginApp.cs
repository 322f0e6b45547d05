using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// This enum allows the Audit creator to indicate the originating application
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum AuditOriginApp : int
    {
        /// <summary>
        /// The Alarm Event subsystem
        /// </summary>
        ALARM_EVENT_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The Audit Trail subsystem
        /// </summary>
        AUDIT_TRAILS_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The Device Services subsystem
        /// </summary>
        DEVICE_SERVICES_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The MCE subsystem
        /// </summary>
        MCE_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The Site Services subsystem
        /// </summary>
        SITE_SERVICES_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The Trend subsystem
        /// </summary>
        TREND_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The System Security subsystem
        /// </summary>
        SYSTEM_SECURITY_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The N2 subsystem
        /// </summary>
        N2_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The General Properties of Audits
        /// </summary>
        GENERAL_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The Device Manager
        /// </summary>
        DEVICE_MANAGER_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The Web Services subsystem
        /// </summary>
        WEB_SERVICES_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The Energy Management subsystem
        /// </summary>
        ENERGY_MANAGEMENT_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The Interlock subsystem
        /// </summary>
        INTERLOCK_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The MCO subsystem
        /// </summary>
        MCO_AUDIT_ORIGIN_APP,
        /// <summary>
        /// The ScheduleObj subsystem
        /// </summary>
        SCHEDULEOBJ_AUDIT_ORIGIN_APP,
    }
}
