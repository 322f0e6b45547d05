/*
 * XmlSerializer mapping for a struct value: an ordered array of structElement children, each
 * holding one typed value. The element name of that value comes from ValueElementName through
 * XmlChoiceIdentifier, so writing uses it to pick the tag and reading sets it from the tag found.
 * The enumerator and the ICoreXmlValue members expose the elements to generic value handling.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <summary>A structure value: &lt;struct&gt;&lt;structElement&gt;value&lt;/structElement&gt;...&lt;/struct&gt;.</summary>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class @struct
    {
        [XmlElementAttribute("structElement")]
        public structStructElement[] structElement;

        public @struct()
        {
        }

        /// <summary>
        /// Leaves every slot null for the caller to fill.
        /// </summary>
        public @struct(int size)
        {
            structElement = new structStructElement[size];
        }

        /// <summary>
        /// Copies the collection into a new array in its own order, so later changes to the
        /// collection are not seen.
        /// </summary>
        public @struct(ICollection<structStructElement> elements)
        {
            structElement = new structStructElement[elements.Count];
            elements.CopyTo(structElement, 0);
        }

        /// <summary>
        /// A public GetEnumerator lets foreach run over a struct directly; a null array yields
        /// nothing, and null slots are yielded as null.
        /// </summary>
        public IEnumerator<ICoreXmlValue> GetEnumerator()
        {
            if (structElement == null)
                yield break;

            foreach (var item in structElement)
                yield return item;
        }
    }

    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class structStructElement : ICoreXmlValue
    {
        /// <summary>
        /// Several names share one CLR type (string for unsignedLong, date, time, unsignedByte,
        /// unsignedShort, oid and string), so only ValueElementName tells them apart. For example,
        /// FromUInt16(5) writes &lt;unsignedShort&gt;5&lt;/unsignedShort&gt;. The runtime type of
        /// Value must match the type listed for that name, or serialization fails.
        /// </summary>
        [XmlElementAttribute("none", typeof(object))]
        [XmlElementAttribute("boolean", typeof(bool))]
        [XmlElementAttribute("unsignedLong", typeof(string), DataType = "integer", IsNullable = true)]
        [XmlElementAttribute("long", typeof(int))]
        [XmlElementAttribute("float", typeof(float))]
        [XmlElementAttribute("double", typeof(double))]
        [XmlElementAttribute("hexBinary", typeof(byte[]), DataType = "hexBinary", IsNullable = true)]
        [XmlElementAttribute("string", typeof(string), IsNullable = true)]
        [XmlElementAttribute("bits", typeof(bits), IsNullable = true)]
        [XmlElementAttribute("enum", typeof(XmlEnum), IsNullable = true)]
        [XmlElementAttribute("date", typeof(string), IsNullable = true)]
        [XmlElementAttribute("time", typeof(string), IsNullable = true)]
        [XmlElementAttribute("BACoid", typeof(BACoid), IsNullable = true)]
        [XmlElementAttribute("unsignedByte", typeof(string), DataType = "integer", IsNullable = true)]
        [XmlElementAttribute("short", typeof(short))]
        [XmlElementAttribute("unsignedShort", typeof(string), DataType = "integer", IsNullable = true)]
        [XmlElementAttribute("oid", typeof(string), DataType = "integer", IsNullable = true)]
        [XmlElementAttribute("list", typeof(list))]
        [XmlElementAttribute("listof", typeof(listof))]
        [XmlElementAttribute("array", typeof(array))]
        [XmlElementAttribute("struct", typeof(@struct))]
        [XmlElementAttribute("objref", typeof(objref), IsNullable = true)]
        [XmlElementAttribute("attrref", typeof(attrref), IsNullable = true)]
        [XmlElementAttribute("numeric", typeof(object), IsNullable = true)]
        [XmlChoiceIdentifierAttribute("ValueElementName")]
        public object Value;

        /// <summary>
        /// Ignored as its own member because the serializer fills and reads it through the choice
        /// identifier, so ParmDataType member names must match these element names.
        /// </summary>
        [XmlIgnoreAttribute()]
        public ParmDataType ValueElementName;

        public structStructElement()
        {
        }

        public structStructElement(object valueIn, ParmDataType valueElementNameIn)
        {
            Value = valueIn;
            ValueElementName = valueElementNameIn;
        }

        // Unsigned values are held as text, as the XML mapping declares them xs:integer strings.
        public static structStructElement FromString(string value) { return new structStructElement(value, ParmDataType.@string); }

        public static structStructElement FromUInt16(ushort value) { return new structStructElement(value.ToString(), ParmDataType.unsignedShort); }

        public static structStructElement FromUInt32(uint value) { return new structStructElement(value.ToString(), ParmDataType.unsignedLong); }

        /// <summary>
        /// The enum value is stored as an XmlEnum of the given set and element id.
        /// </summary>
        public static structStructElement FromEnum(uint set, ushort value) { return new structStructElement(new XmlEnum(set, value), ParmDataType.@enum); }

        [XmlIgnore]
        object ICoreXmlValue.DataValue { get { return Value; } }

        /// <summary>
        /// Exposes the element name as the value's data type.
        /// </summary>
        [XmlIgnore]
        ParmDataType ICoreXmlValue.DataType { get { return ValueElementName; } }
    }
}
