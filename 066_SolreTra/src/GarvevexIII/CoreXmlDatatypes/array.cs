namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Xml;
    using System.Xml.Serialization;

    using SolreTra.Garvevex;

    /// <summary>
    /// Values and ValuesElementName are parallel arrays: entry i of ValuesElementName names the XML
    /// element used to write Values[i].
    /// </summary>
    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot(Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = false)]
    public class array {
        /// <summary>
        /// Representation of the actual data in the array.
        /// </summary>
        [XmlElement("none", typeof(object))]
        [XmlElement("boolean", typeof(Boolean))]
        [XmlElement("unsignedLong", typeof(String), DataType = "integer", IsNullable = true)]
        [XmlElement("long", typeof(Int32))]
        [XmlElement("float", typeof(Single))]
        [XmlElement("double", typeof(Double))]
        [XmlElement("hexBinary", typeof(Byte[]), DataType = "hexBinary", IsNullable = true)]
        [XmlElement("string", typeof(String), IsNullable = true)]
        [XmlElement("bits", typeof(bits), IsNullable = true)]
        [XmlElement("enum", typeof(XmlEnum), IsNullable = true)]
        [XmlElement("date", typeof(String), IsNullable = true)]
        [XmlElement("time", typeof(String), IsNullable = true)]
        [XmlElement("BACoid", typeof(BACoid), IsNullable = true)]
        [XmlElement("unsignedByte", typeof(String), DataType = "integer", IsNullable = true)]
        [XmlElement("short", typeof(Int16))]
        [XmlElement("unsignedShort", typeof(String), DataType = "integer", IsNullable = true)]
        [XmlElement("oid", typeof(String), DataType = "integer", IsNullable = true)]
        [XmlElement("list", typeof(list))]
        [XmlElement("listof", typeof(listof))]
        [XmlElement("array", typeof(array))]
        [XmlElement("struct", typeof(@struct))]
        [XmlElement("objref", typeof(objref), IsNullable = true)]
        [XmlElement("attrref", typeof(attrref), IsNullable = true)]
        [XmlElement("numeric", typeof(object), IsNullable = true)]
        [System.Xml.Serialization.XmlChoiceIdentifier("ValuesElementName")]
        public object[] Values;

        /// <summary>
        /// Type of the corresponding data in the array.  These parallel arrays give info on what Value will be written out; None, Boolean, UnsignedLong, Long, Float, Double, HexBinary, String, Bits,
        /// Enum, Date, Time, BAcoid, list, array, struct, objref, attrref, or numeric.  1:1 with a commandable value, which will have one more than the value array.
        /// </summary>
        [XmlElement("ValuesElementName")]
        [XmlIgnore]
        public ParmDataType[] ValuesElementName;

        public array() {
        }

        /// <summary>
        /// Every element gets the same type, so a mixed-type array must be built by filling the two
        /// fields directly. Throws NullReferenceException on null values.
        /// </summary>
        public array(object[] values, ParmDataType parmDataType) {
            Values = values;
            ValuesElementName = new ParmDataType[values.Length];
            for (var i = 0; i < values.Length; ++i) {
                ValuesElementName[i] = parmDataType;
            }
        }

        /// <summary>
        /// Generates an instance of this class from the passed in XML string. If there is an issue reading the string, no value is returned
        /// </summary>
        /// <param name="xml">A well formed XML string that represents an array class</param>
        /// <returns>An instance that contains the parsed data from the XML parameter</returns>
        public static array Deserialize(string xml) {
            // Goes through XmlCereal, not the ReadXml method below; ReadXml runs only when called
            // directly or from a parent's ReadXml.
            return Deserialize<array>(xml);
        }

        /// <summary>
        /// Generates an XML string from an instance of this class.
        /// </summary>
        /// <returns>An XML string representing this instance.</returns>
        public string Serialize() {
            return SerializeToString(this);
        }

        #region Operator overloads

        public static explicit operator Object[](array anArray) {
            // Returns the live array, not a copy, and yields null for an array read from an empty
            // element.
            return anArray.Values;
        }

        /// <summary>
        /// Explicitly cast this data object to a XmlNode type
        /// </summary>
        public static explicit operator XmlNode(array anArray) {
            return SerializeToXmlNode(anArray);
        }

        /// <summary>
        /// Convert the passed in xml node to array.
        /// </summary>
        /// <param name="aNode">Xml node to convert to array.</param>
        /// <returns>Value object.</returns>
        public static explicit operator array(XmlNode aNode) {
            // Round-trips through the node's outer XML text, so a null node throws
            // NullReferenceException.
            return Deserialize(aNode.OuterXml);
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Array indexer property.
        /// </summary>
        /// <param name="index">Index to use as a zero based index.</param>
        /// <returns>The value contained in the index.</returns>
        [XmlIgnore]
        public object this[int index] {
            get {
                // Writing through the indexer does not touch ValuesElementName, so the value
                // written must match the type already recorded at that index.
                return Values[index];
            }
            set {
                Values[index] = value;
            }
        }

        /// <summary>
        /// The parm data type of the element.
        /// </summary>
        [XmlIgnore]
        public ParmDataType ElementParmDataType { get { return this.ValuesElementName[0]; } }

        /// <summary>
        /// Get the number of values.
        /// </summary>
        [XmlIgnore]
        public int Length {
            get {
                // Throws NullReferenceException after reading an empty <array/>, since ReadXml
                // then sets Values to null.
                return Values.Length;
            }
        }
        #endregion

        #region IXmlSerializable members
        /// <summary>
        /// Hander reading this instance from XML
        /// </summary>
        /// <param name="reader">An XmlReader to read from</param>
        public void ReadXml(XmlReader reader) {
            reader.MoveToContent();
            // Must be captured before ReadStartElement, which moves the reader past the start tag
            // and so loses this information.
            bool originallyEmptyElement = reader.IsEmptyElement;
            reader.ReadStartElement("array");
            // An empty element ends with no end tag to consume, so returning here keeps the reader
            // in step; both fields become null rather than zero-length arrays.
            if (originallyEmptyElement) {
                Values = null;
                ValuesElementName = null;
                return;
            }

            ArrayList valueList = new ArrayList();
            ArrayList typesList = new ArrayList();

            while (reader.IsStartElement()) {
                // The element's local name decides the type; how unknown names are handled is up
                // to ParmDataTypeHelper.Parse.
                ParmDataType parmDataType = ParmDataTypeHelper.Parse(reader.LocalName);
                object values = null;
                if (parmDataType == ParmDataType.@enum) {
                    // create our Value
                    XmlEnum xmlEnum = new XmlEnum();
                    xmlEnum.ReadXml(reader);
                    values = xmlEnum;
                } else if (parmDataType == ParmDataType.array) {
                    // Nested arrays recurse, each reading its own start and end tags, so the loop
                    // resumes at the next sibling.
                    array array = new array();
                    array.ReadXml(reader);
                    values = array;
                } else if (ParmDataTypeHelper.IsBasicServicesType(parmDataType)) {
                    // An empty basic-type element such as <string/> is stored as a null value, not
                    // as an empty string.
                    bool isEmptyElement = reader.IsEmptyElement;
                    reader.ReadStartElement();
                    if (!isEmptyElement) {
                        // Basic types are kept as their raw text, not converted to their .NET
                        // types.
                        values = reader.ReadString();
                        reader.ReadEndElement();
                    }
                } else {
                    // Types with no reader here are skipped, but a null entry and its type are
                    // still added so the two arrays stay index-aligned.
                    reader.Skip();
                }
                valueList.Add(values);
                typesList.Add(parmDataType);
            }
            // Consumes the </array> closing tag; the loop stops at it because IsStartElement is
            // false there.
            reader.ReadEndElement();

            Values = new object[valueList.Count];
            valueList.CopyTo(Values);

            ValuesElementName = new ParmDataType[typesList.Count];
            typesList.CopyTo(ValuesElementName);
        }

        #endregion

        private static T Deserialize<T>(string xml) {
            return XmlCereal.Deserialize<T>(xml);
        }

        private static string SerializeToString(array anArray) {
            return XmlCereal.SerializeToString(anArray);
        }

        private static XmlNode SerializeToXmlNode(array anArray) {
            return XmlCereal.SerializeToXmlNode(anArray);
        }

        /// <summary>
        /// GetEnumerator override.  We can still use "Foreach" by using this method. MsgObject classes return this to produce an enumerator.
        /// </summary>
        public IEnumerator<ICoreXmlValue> GetEnumerator() {
            // Yields nothing for an array read from an empty element instead of throwing.
            if (this.Values == null || this.ValuesElementName == null || this.ValuesElementName.Length == 0)
                yield break;
            // Every value is wrapped using the first element's type, so mixed-type arrays are
            // reported under one type.
            ParmDataType dataType = this.ValuesElementName[0];
            foreach (object o in this.Values) {
                yield return new data(o, dataType);
            }
        }
    }
}
