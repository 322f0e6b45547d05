namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
    using System;
    using System.Xml.Serialization;

    using SolreTra.Garvevex;
    using SolreTra.GarvevexIII.Constants;

    /// <summary>
    /// Bits bundle. BACnet bit string
    /// </summary>
    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot(Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = true)]
    public class bits {
        [XmlAttribute(DataType = "integer")]
        public string set;

        [XmlText]
        public string Value;

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public bits() {
        }

        /// <summary>
        /// Constructor to create an instance of the bits class.
        /// </summary>
        /// <param name="bitString">A string of bits.</param>
        public bits(string bitString) {
            // Null is refused so that Value is set whenever this constructor is used; the default
            // constructor can still leave it null.
            if (bitString == null) {
                throw new ArgumentNullException("bitString");
            }
            this.Value = bitString;
        }

        /// <summary>
        /// Constructor to create an instance of the bits class.
        /// </summary>
        /// <param name="bitString">A string of bits.</param>
        /// <param name="enumSet">An enumset.</param>
        public bits(string bitString, EnumSets enumSet) {
            if (bitString == null) {
                throw new ArgumentNullException("bitString");
            }
            this.Value = bitString;
            // The enum set is written as its unsigned 16-bit number in the set attribute.
            this.set = ((ushort)enumSet).ToString();
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Get the bit string stored in the Value property. Returns an empty string if the value is null.
        /// </summary>
        public string BitString { get { return this.Value ?? string.Empty; } }

        #endregion
    }
}
