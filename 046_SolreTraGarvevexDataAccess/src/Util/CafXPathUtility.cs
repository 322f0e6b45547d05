/*
 * Builds XPath strings for CAF XML documents from class ids, attribute ids and object references.
 * Enum values are written as their integer values. Callers must map the "jalberio" prefix in the
 * XmlNamespaceManager that runs the query.
 */
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.Util
{
    /// <summary>
    /// Builds XPath strings that all assume the "jalberio" prefix is mapped in the namespace
    /// manager that evaluates them.
    /// </summary>
    internal static class CafXPathUtility
    {
        internal const string NamespacePrefix = "jalberio";
        internal static readonly string RootExpression = "jalberio:objects";
        internal static readonly string ObjectExpression = "jalberio:object";
        internal static readonly string PropertyExpression = "jalberio:property";
        /// <summary>
        /// These are positions counted from 1 among the structElement children, used with
        /// FormatComplexClassAttributeSearchPath.
        /// </summary>
        public static readonly int SabdiInterfaceNameStructelementIndex = 12;
        public static readonly int SabdiInterfaceRevisionStructelementIndex = 13;
        /// <summary>
        /// These are element names for the value node under a structElement; they become the last
        /// step before text().
        /// </summary>
        public static readonly string StringDataType = "string";
        public static readonly string UnsignedShortDataType = "unsignedShort";

        internal static string FormatObjectQuery(ClassId id)
        {
            // Enum values are written as integers, e.g. an attribute with value 2 gives
            // "jalberio:property[@id='2']".
            return string.Format($"{ObjectExpression}[@classid='{(int)id}']");
        }

        internal static string FormatTwoObjectQuery(ClassId id, ClassId id2)
        {
            // Selects objects of either class, e.g. ids 5 and 9 give "jalberio:object[@classid='5'
            // or @classid='9']".
            return string.Format($"{ObjectExpression}[@classid='{(int)id}' or @classid='{(int)id2}']");
        }

        internal static string FormatObjectQuery(string reference)
        {
            // The reference is placed as given between single quotes, so it must not contain a
            // single quote itself.
            return $"{ObjectExpression}[@ref='{reference}']";
        }

        internal static string FormatPropertyQuery(ClassAttr attr)
        {
            return string.Format($"{PropertyExpression}[@id='{(int)attr}']");
        }

        internal static string FormatAnyClassPropertyQuery(ClassAttr attr)
        {
            // The leading "//" searches the whole document, so properties of any object class
            // match.
            return $"//{FormatPropertyQuery(attr)}";
        }

        internal static string FormatPropertyQuery(ClassId classId, ClassAttr attr)
        {
            // Joins the two queries into a path relative to the context node, e.g. class 5 and
            // attribute 2 give "jalberio:object[@classid='5']/jalberio:property[@id='2']".
            return $"{FormatObjectQuery(classId)}/{FormatPropertyQuery(attr)}";
        }

        public static string FormatClassAttributeSearchPath(ClassId objectId, ClassAttr propertyId, string dataType)
        {
            // The path starts at the document root and goes through the "objects" element, so it
            // can be run from any node.
            return "/" + RootExpression + "/" + FormatObjectQuery(objectId) + "/" + FormatPropertyQuery(propertyId);
        }

        public static string FormatComplexClassAttributeSearchPath(ClassId objectId, ClassAttr propertyId, int index, string dataType)
        {
            // The index is an XPath position counted from 1. For example, index 12 with "string"
            // ends in ".../jalberio:structElement[12]/jalberio:string/text()".
            return $"/{RootExpression}/{FormatObjectQuery(objectId)}/{FormatPropertyQuery(propertyId)}/{NamespacePrefix}:data/{NamespacePrefix}:struct/{NamespacePrefix}:structElement[{index}]/{NamespacePrefix}:{dataType}/text()";
        }
    }
}
