/*
 * Wraps the list element of the Core namespace: an array of listListElement entries, each pairing
 * a value with the element name it is written under. The constructors copy a collection or an
 * argument list into that array. GetEnumerator hands the entries back as ICoreXmlValue, so callers
 * read DataValue and DataType without knowing the concrete entry type.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class list
    {
        /// <remarks/>
        [XmlElementAttribute("listElement")]
        public listListElement[] listElement;

        public list()
        {
        }

        /// <summary>
        /// Copies the entries into a new array of exactly elements.Count slots, keeping their order
        /// and any duplicates. An empty collection gives a zero-length array rather than null, and
        /// a null collection throws when Count is read.
        /// </summary>
        public list(ICollection<listListElement> elements)
        {
            listElement = new listListElement[elements.Count];
            elements.CopyTo(listElement, 0);
        }

        /// <summary>
        /// The cast sends the call to the collection constructor; without it, overload resolution
        /// would pick this constructor again. Calling it with no arguments yields an empty array.
        /// </summary>
        public list(params listListElement[] elements) : this((ICollection<listListElement>)elements)
        {
        }

        /// <summary>
        /// A public GetEnumerator is enough for foreach to work on a list directly. The null check
        /// runs lazily on the first MoveNext, so a list that was never filled enumerates as empty.
        /// </summary>
        public IEnumerator<ICoreXmlValue> GetEnumerator()
        {
            if (listElement == null) 
                yield break;

            foreach (var item in listElement)
                yield return item;
        }
    }

    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class listListElement : ICoreXmlValue
    {
        /// <remarks/>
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

        /// <remarks/>
        [XmlIgnoreAttribute()]
        public ParmDataType ValueElementName;

        public listListElement()
        {
        }

        /// <summary>
        /// ValueElementName is the choice identifier for Value, so the serializer writes Value
        /// under that element name and the two must agree. For example, (ParmDataType.@string,
        /// "abc") is written as a string element.
        /// </summary>
        public listListElement(ParmDataType valueElementNameIn, object valueIn)
        {
            ValueElementName = valueElementNameIn;
            Value = valueIn;
        }

        [XmlIgnore]
        object ICoreXmlValue.DataValue { get { return Value; } }

        [XmlIgnore]
        ParmDataType ICoreXmlValue.DataType { get { return ValueElementName; } }

    }
}
