using System;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Enumeration for the recognized trend object types
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum TrendObjectType
    {
        /// <summary>
        /// Numeric trend object type
        /// </summary>
        Numeric = 1,
        /// <summary>
        /// Digital trend object type
        /// </summary>
        Digital = 2,
        /// <summary>
        /// Boolean trend object type
        /// </summary>
        Boolean = 3
    }
}
