using System;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Tags used in Trend Samples.  The values represent the
    /// ASCII numeric that should be used in the value field for
    /// that sample type.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum TrendSampleTag
    {
        /// <summary>
        /// Tag used for Log Status Samples
        /// </summary>
        LogStatus = 1,

        /// <summary>
        /// Tag used for Boolean Samples
        /// </summary>
        Boolean = 2,

        /// <summary>
        /// Tag used for Real Samples
        /// </summary>
        Real = 3,

        /// <summary>
        /// Tag used for Enumerated Samples
        /// </summary>
        Enumerated = 4,

        /// <summary>
        /// Tag used for Unsigned Samples
        /// </summary>
        Unsigned = 5,

        /// <summary>
        /// Tag used for Signed Samples
        /// </summary>
        Signed = 6,

        /// <summary>
        /// Tag used for Bit String Samples
        /// </summary>
        BitString = 7,

        /// <summary>
        /// Tag used for NULL Samples
        /// </summary>
        None = 8,

        /// <summary>
        /// Tag used for Status Error Samples.
        /// </summary>
        Error = 9,

        /// <summary>
        /// Tag used for Time Change Samples
        /// </summary>
        TimeChange = 10
    }
}
