/*
 * Declares the enumerations for generic interface elements. Entries in the first namespace carry
 * EnumEntryText strings; the two match-rule enumerations in the second namespace carry none.
 */
using SolreTra.Tools.Useful.Xml;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements {
    public enum AttributeWriteStrategy {
        [EnumEntryText("direct")] Direct,
        [EnumEntryText("outOfService")] OutOfService,
    }

    public enum AttributeOwnershipType {
        [EnumEntryText("readOnly")] ReadOnly,
        [EnumEntryText("writeable")] Writeable,
        [EnumEntryText("configurable")] Configurable,
    }

    public enum MeasurementSystem {
        [EnumEntryText("imperial")] Imperial,
        [EnumEntryText("metric")] Metric,
        /// <summary>
        /// None is the only entry here without an EnumEntryText string.
        /// </summary>
        None
    }
}

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces {
    public enum FirmwareRevisionMatchRule { DoNotUse, Inclusive, Exclusive }
    public enum ModelNameMatchingRule { DoNotUse, ExactMatch, PrefixMatch }
}
