using System;
using System.Xml.Serialization;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII.Constants
{
    /// <summary>
    /// BACnet encoding options enumeration.
    /// The order specified represents the priority of encoding, if
    /// support exists in the system.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public enum BACnetEncodingType : ushort
    {
        /// <summary>
        /// Unicode
        /// </summary>
        UNICODE_ENCODING = 0,

        /// <summary>
        /// ASCII
        /// </summary>
        ASCII_ENCODING = 1,

        /// <summary>
        /// Double byte code page 932
        /// </summary>
        DBCS_CODEPAGE_932 = 2,

        /// <summary>
        /// UTF-8
        /// </summary>
        UTF_8_ENCODING = 3,
    }
}
