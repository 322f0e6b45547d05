namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
    using System;
    using System.Xml.Serialization;

    using SolreTra.Garvevex;
    using SolreTra.GarvevexIII.Constants;

    [XmlType("column", Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot("column", Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = false)]
    public class Column {

        /// <summary>
        /// Attribute set identification.
        /// </summary>
        [XmlAttribute("set")]
        public ulong Set;

        /// <summary>
        /// Controls whether Set is written; the default constructor leaves it false and Set is
        /// omitted.
        /// </summary>
        [XmlIgnore]
        public bool SetSpecified;

        /// <summary>
        /// The bit-string defining enabled Notifications (enabled if corresponding bit is 1), or the enum defining the columns requested from a summary query (and are also returned in the response). If in the request the bits are converted into an array of 1's and 0's.
        /// </summary>
        [XmlText]
        public string Value;

        /// <summary>
        /// No parameter constructor required for serialization.
        /// </summary>
        public Column() { }

        /// <summary>
        /// Constructor with specification of attribute set and value.
        /// </summary>
        /// <param name="set">Attribute set.</param>
        /// <param name="value">Value to set in column.</param>
        public Column(ulong set, int value) {
            // Setting SetSpecified here makes the set attribute appear in the output even when set
            // is 0.
            Set = set;
            SetSpecified = true;
            // The value is stored as decimal text, e.g. 42 becomes "42".
            Value = value.ToString();
        }
    }
}
