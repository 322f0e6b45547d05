using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Describes what action the trend log should perform when the trend log buffer is full.
    /// 
    /// This status can be read via the BACnet property, PROP_STOP_WHEN_FULL.
    /// </summary>
    /// <remarks>
    /// This data type is a bool.
    /// </remarks>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum ActionWhenFull
    {
        /// <summary>
        /// This indicates that the trend log should roll over and remove the
        /// earliest entry when a new entry is added to a buffer that is full.
        /// </summary>
        ROLLOVER,

        /// <summary>
        /// This value indicates that the trend log should cease logging when the
        /// buffer is full.
        /// </summary>
        STOP
    }
}
