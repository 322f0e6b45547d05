using System;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Describes what class of audit is to be recorded
    /// </summary>
    [Obsolete("This enum set is being replaced with the enum set that uses critical and non-critical events.")]
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum AuditClass 
    { 
        /// <summary>
        /// Audit Class Identifying an Audit Log entry as the result of a User Action
        /// </summary>
        USER_ACTION = 1,
        /// <summary>
        /// Audit Class Identifying an Audit Log entry as the result of a System Error
        /// </summary>
        SYSTEM_ERROR,
        /// <summary>
        /// Audit Class Identifying an Audit Log entry as the result of an Application
        /// </summary>
        APPLICATION,
        /// <summary>
        /// Audit Class Identifying an Audit Log entry as the result of the System
        /// </summary>
        SYSTEM,
        /// <summary>
        /// Audit Class Identifying an Audit Log entry as the result of Diagnostic
        /// </summary>
        DIAGNOSTIC 
    };
}
