namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
    using System;
    using System.Xml.Serialization;

    using SolreTra.Garvevex;
    using SolreTra.GarvevexIII.Constants;

    /// <summary>
    /// Attribute reference. Can be an attribute ref or name ref.
    /// </summary>
    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot(Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = true ) ]
    public class attrref {
        [XmlAttribute(DataType = "integer")]
        public string id;

        [XmlAttribute]
        public string name;

        [XmlAttribute]
        public string itemName;

        [XmlAttribute]
        public string BACoid;

        [XmlAttribute]
        public string address;

        [XmlAttribute]
        public string devBACoid;

        [XmlText]
        public string Value;

        #region Constructors
        /// <summary>
        /// Default constructor.
        /// </summary>
        public attrref() {
        }

        /// <summary>
        /// Constructor used to create an attribute reference.
        /// </summary>
        /// <param name="objectReference">A string value that is the object reference for example "/NES1/VAV53;".</param>
        /// <param name="attr">An attribute ID that represents a BACnet Class Attribute.</param>
        public attrref(string objectReference, ClassAttr attr) {
            Value = objectReference;
            // The enum is written as its unsigned 16-bit numeric value, e.g. an attribute value of
            // 85 becomes id "85".
            id = ((ushort)attr).ToString();
        }
        #endregion
        #region Public Properties

        /// <summary>
        /// Gets the object reference stored in the Value property. Returns an empty string if the value is null.
        /// </summary>
        public string Reference { get { return Value ?? string.Empty; } }

        /// <summary>
        /// Converts the id string value to a ClassAttr. If the id is null or there is an error parsing the value, returns ClassAttr.AttrNone.
        /// </summary>
        /// <returns>Returns a ClassAttr that is either the correct value or ClassAttr.AttrNone if id is null or there is an error parsing the value.</returns>
        public ClassAttr ClassAttr {
            // Parse failures, including text outside 0..65535, map to AttrNone, so a bad id cannot
            // be told apart from a real AttrNone.
            get {
                if (id == null)
                    return ClassAttr.AttrNone;
                try {
                    return (ClassAttr)ushort.Parse(id);
                } catch (Exception) {
                    return ClassAttr.AttrNone;
                }
            }
        }
        #endregion
    }
}
