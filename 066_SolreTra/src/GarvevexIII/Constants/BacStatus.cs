using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII.Constants
{
    /// <summary>
    /// Enumeration of BackStatus values for BACnetStatusFlags.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum BacStatus : ushort
    {
        /// <summary>
        /// The "IN_ALARM" bit in a BACnet status flag.
        /// </summary>
        IN_ALARM_ENUM,

        /// <summary>
        /// The "FAULT" bit in a BACnet status flag.
        /// </summary>
        FAULT_ENUM,

        /// <summary>
        /// The "OVERRIDEN" bit in a BACnet status flag.
        /// </summary>
        OVERRIDEN_ENUM,

        /// <summary>
        /// The "OUT_OF_SERVICE" bit in a BACnet status flag
        /// </summary>
        OUT_OF_SERVICE_ENUM ,     
    }
}
