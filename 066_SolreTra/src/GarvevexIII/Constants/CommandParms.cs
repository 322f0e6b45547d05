using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII.Constants
{
    /// <summary>
    /// Provide an enumeration of Command Parameter Enums that are currently available.
    /// </summary>
    /// <remarks>
    /// The names and values of these enums exactly mirror those provided by the TestCommand::ParmIdEnum
    /// enumeration.
    /// </remarks>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum CommandParms : ushort
    {
        /// <summary>
        /// Values are implicit and sequential from zero to 34, so order must mirror the native
        /// parameter enum exactly; inserting or reordering shifts every following id.
        /// </summary>
        VALUE_CMDPARM   ,
        PRIORITY_CMDPARM,
        ATTRIBUTE_CMDPARM      ,
        PHONE_NUMBER_CMDPARM   ,
        CONNECT_TO_CMDPARM     ,
        MODEM_INIT_STRING_CMDPARM ,
        APPEND_CRLF_CMDPARM  ,
        PUMP_STRING_CMDPARM  ,
        CONNECTION_ID_CMDPARM ,
        DLLR_FOR_CMDPARM   ,
        LOGIN_ID_CMDPARM,
        PASSWORD_CMDPARM ,
        NEW_PASSWORD_CMDPARM  ,
        CONFIRM_NEW_PASSWORD_CMDPARM  ,
        DESTINATION_CMDPARM,
        ORIGINAL_NAME_CMDPARM ,
        UPDATED_NAME_CMDPARM  ,
        NEWNAME_CMDPARM,
        UPDATEREF_CMDPARM ,
        VALID_DAYS_CMDPARM,
        FROM_TIME_CMDPARM,
        TO_TIME_CMDPARM  ,
        REC_CHOICE_CMDPARM,
        CONF_NOTIF_CMDPARM ,
        TO_NORMAL_CMDPARM,
        TO_FAULT_CMDPARM,
        TO_OFFNORMAL_CMDPARM  ,
        INDEX_CMDPARM  ,
        N2ADDR_CMDPARM ,
        TRUNKNUM_CMDPARM    ,
        COMMON_LOAD_DATA_CMDPARM  ,
        ARCHIVE_CMDPARM  ,
        SCHEDULED_TIME_CMDPARM,
        UNITS_CMDPARM ,
        DISPLAY_PRECISION_CMDPARM,
        /// <summary>
        /// This member is pinned to 59, leaving 35 through 58 unassigned here; the name uses
        /// CMDPRM, not CMDPARM.
        /// </summary>
        CONNECTION_QUALITY_CMDPRM = 59,
    };
}
