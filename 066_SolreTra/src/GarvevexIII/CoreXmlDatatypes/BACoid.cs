namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
    using System;
    using System.Xml.Serialization;

    using SolreTra.Garvevex;

    /// <summary>
    /// Library XML reference specialization
    /// </summary>
    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot(Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = true)]
    public class BACoid {
        [XmlAttribute(DataType = "integer")]
        public string id;

        [XmlAttribute]
        public string name;

        [XmlText(DataType = "integer")]
        public string Value;

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public BACoid() {
        }

        /// <summary>
        /// The limits match a BACnet object identifier: a 10-bit class (0..1023) and a 22-bit
        /// instance (0x3FFFFF = 4194303).
        /// </summary>
        public BACoid(uint classId, uint instanceNumber) {
            if (instanceNumber > 0x3FFFFF) throw new ArgumentOutOfRangeException("instanceNumber");
            if (classId > 1023) throw new ArgumentOutOfRangeException("classId");
            // Instance number goes in the element text and the class in the id attribute.
            Value = instanceNumber.ToString();
            id = classId.ToString();
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Parses the value string to unsigned integer. If the value is null or there is an error parsing the value, returns 0.
        /// </summary>
        /// <returns>Returns unsigned integer (uint) of the value. If the value is null or there is an error parsing the value, returns 0.</returns>
        [XmlIgnore]
        public uint InstanceNumber {
            // 0 is returned both for a missing or unparsable value and for a real instance 0, so
            // callers cannot tell them apart.
            get {
                if (this.Value == null)
                    return 0;
                try {
                    return uint.Parse(this.Value);
                } catch (Exception) {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Parses the id string to unsigned integer. If the id is null or there is an error parsing the value, returns 0.
        /// </summary>
        /// <returns>Returns unsigned integer (uint)of the id. If the id is null or there is an error parsing the value, returns 0.</returns>
        [XmlIgnore]
        public uint BACnetClassId {
            // As with InstanceNumber, 0 stands for both a real class 0 and a missing or bad id.
            get {
                if (this.id == null)
                    return 0;
                try {
                    return uint.Parse(this.id);
                } catch (Exception) {
                    return 0;
                }
            }
        }
        #endregion
    }
}
