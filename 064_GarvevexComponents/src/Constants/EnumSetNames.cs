namespace Garvevex.Components.Constants
{
    /// <summary>
    /// Provides convenience methods for enum set names.
    /// </summary>
    /// <remarks>
    /// Constants should mirror the Garvevex API unless they are styled otherwise for a specific purpose, such as user
    /// interfaces.
    /// </remarks>
    public static class EnumSetNames
    {
        /// <summary>
        /// "attribute-reference"
        /// </summary>
        public static string AttributeReference { get; } = "attribute-reference";

        /// <summary>
        /// "bacoid"
        /// </summary>
        public static string Bacoid { get; } = "bacoid";

        /// <summary>
        /// "date"
        /// </summary>
        public static string Date { get; } = "date";

        /// <summary>
        /// "date-time"
        /// </summary>
        public static string DateTime { get; } = "date-time";

        /// <summary>
        /// "garvevex-date"
        /// </summary>
        public static string GarvevexDate { get; } = "garvevex-date";

        /// <summary>
        /// "garvevex-time"
        /// </summary>
        public static string GarvevexTime { get; } = "garvevex-time";

        /// <summary>
        /// "object-reference"
        /// </summary>
        public static string ObjectReference { get; } = "object-reference";

        /// <summary>
        /// "time"
        /// </summary>
        public static string Time { get; } = "time";

        /// <summary>
        /// "attributeEnumSet"
        /// </summary>
        public static string Attribute { get; } = "attributeEnumSet";

        /// <summary>
        /// "attributeCategoryEnumSet"
        /// </summary>
        public static string AttributeCategory { get; } = "attributeCategoryEnumSet";

        /// <summary>
        /// "displayPrecisionEnumSet"
        /// </summary>
        public static string DisplayPrecision { get; } = "displayPrecisionEnumSet";

        /// <summary>
        /// "elementNameEnumSet"
        /// </summary>
        public static string ElementName { get; } = "elementNameEnumSet";

        /// <summary>
        /// "enumerationSetNamesEnumSet"
        /// </summary>
        public static string EnumerationSetNames { get; } = "enumerationSetNamesEnumSet";

        /// <summary>
        /// "groupTypeEnumSet"
        /// </summary>
        public static string GroupType { get; } = "groupTypeEnumSet";

        /// <summary>
        /// "objectTypeEnumSet"
        /// </summary>
        public static string ObjectType { get; } = "objectTypeEnumSet";

        /// <summary>
        /// "unitEnumSet"
        /// </summary>
        public static string Unit { get; } = "unitEnumSet";

        /// <summary>
        /// "viewGroupEnumSet"
        /// </summary>
        public static string ViewGroup { get; } = "viewGroupEnumSet";

        /// <summary>
        /// "viewNameEnumSet"
        /// </summary>
        public static string ViewName { get; } = "viewNameEnumSet";

        /// <summary>
        /// "statusEnumSet"
        /// </summary>
        public static string Status { get; } = "statusEnumSet";

        /// <summary>
        /// "objectCategoryEnumSet"
        /// </summary>
        public static string ObjectCategory { get; } = "objectCategoryEnumSet";

        /// <summary>
        /// "writePriorityEnumSet"
        /// </summary>
        public static string WritePriority { get; } = "writePriorityEnumSet";
    }
}
