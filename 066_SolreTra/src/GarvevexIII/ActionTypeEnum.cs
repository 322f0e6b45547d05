using System;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Describes the action performed when a write to a in support of a "AuditActionType"
    /// object occurs.
    /// </summary>
    /// <remarks>
    /// This data type is a uint16.
    /// </remarks>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum ActionTypeEnum : ushort
    {
        /// <summary>
        /// Indicates the write sub-type of an Audit Action
        /// </summary>
        WRITE,  
        /// <summary>
        /// Indicates the command sub-type of an Audit Action
        /// </summary>
        COMMAND, 
        /// <summary>
        /// Indicates the create sub-type of an Audit Action
        /// </summary>
        CREATE, 
        /// <summary>
        /// Indicates the delete sub-type of an Audit Action
        /// </summary>
        DELETE,
        /// <summary>
        /// Indicates the error sub-type of an Audit Action
        /// </summary>
        ERRORLOG,
        /// <summary>
        /// Indicates the subsystem sub-type of an Audit Action
        /// </summary>
        SUBSYSTEM
    }
}
