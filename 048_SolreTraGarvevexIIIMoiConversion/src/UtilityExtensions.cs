
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.GarvevexIII.MoiConversions
{
    /// <summary>BACnet application tag numbers and number text for the XML.</summary>
    internal static class UtilityExtensions
    {
        internal const byte APPLICATION_TAG_NUMBER_NULL = 0;
        internal const byte APPLICATION_TAG_NUMBER_ENUMERATED = 9;

        /// <summary>The value for the XML text: negative zero becomes zero, so "-0" is never written.</summary>
        internal static float AsNormalizedXmlFloat(this float value)
        {
            return value == 0 ? 0f : value;
        }

        /// <summary>The value for the XML text: negative zero becomes zero, so "-0" is never written.</summary>
        internal static double AsNormalizedXmlDouble(this double value)
        {
            return value == 0 ? 0d : value;
        }
    }

    /// <summary>Class ids with a layout of their own in an MOI (numbers as in 011's ClassSet).</summary>
    internal enum ClassType : ushort
    {
        AppObject = 236,
    }

    /// <summary>
    /// Converter of a directory of PSS (persistent object) files. The PSS file layout is in no file of
    /// the repo, so this conversion cannot be done here.
    /// </summary>
    internal class PSStoXML
    {
        internal Status PssToXml(string pssDir, System.IO.Stream classFileStream, ushort version)
        {
            throw new System.NotSupportedException("The PSS file layout is not available; PssToXml cannot convert " + pssDir);
        }
    }
}
