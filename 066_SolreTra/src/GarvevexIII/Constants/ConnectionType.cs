using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII.Constants
{
    /// <summary>
    /// Provide an enumeration of connection types currently supported in the Connection Services subsystem.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum ConnectionType
    {
        /// <summary>
        /// Implicit values: Lan is 0, Dial is 1.
        /// </summary>
        Lan,
        Dial
    }
}
