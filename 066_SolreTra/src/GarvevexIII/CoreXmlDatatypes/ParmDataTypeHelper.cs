/*
 * Turns an XML element name into its ParmDataType, accepting only exact, case-sensitive member
 * names, and tells which types count as basic services types.
 */
using System;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <summary>
    /// Maps the XML element names of values to ParmDataType, as uniquePropArrayPropTypeHelper does
    /// for uniquePropArrayPropType.
    /// </summary>
    public static class ParmDataTypeHelper
    {
        public static ParmDataType Parse(string type)
        {
            if (type == null)
                throw new ArgumentNullException("type");

            // TryParse with ignoreCase false also accepts numeric text, so IsDefined rejects
            // numbers with no member and the leading-digit test rejects numbers that do match one.
            // An empty string fails TryParse first, so type[0] is never read for it.
            ParmDataType result;
            // The element names are the member names, e.g. "unsignedShort" or "struct".
            if (!Enum.TryParse(type, false, out result) || !Enum.IsDefined(typeof(ParmDataType), result) || char.IsDigit(type[0]))
                throw new ArgumentException("The value " + type + " was not found in ParmDataType", "type");
            return result;
        }

        public static bool IsBasicServicesType(ParmDataType dataType)
        {
            // Thirteen types answer true; every other member, among them struct, list, listof and
            // hexBinary, answers false.
            switch (dataType)
            {
                case ParmDataType.boolean:
                case ParmDataType.unsignedLong:
                case ParmDataType.@long:
                case ParmDataType.@float:
                case ParmDataType.@double:
                case ParmDataType.@string:
                case ParmDataType.@enum:
                case ParmDataType.date:
                case ParmDataType.time:
                case ParmDataType.unsignedByte:
                case ParmDataType.@short:
                case ParmDataType.unsignedShort:
                case ParmDataType.array:
                    return true;
                default:
                    return false;
            }
        }
    }
}
