/*
 * Models listof, a list whose items share one declared type. Values holds the items, and
 * ValuesElementName, the serializer's choice identifier, holds one element name per item. The
 * sized and collection constructors fill every name slot with the same type, while the indexer and
 * Length work on Values alone. GetEnumerator wraps each item with the first name, and ValuesAsType
 * filters the items by CLR type.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class listof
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
        [XmlChoiceIdentifierAttribute("ValuesElementName")]
        public object[] Values;

        /// <remarks/>
        [XmlElementAttribute("ValuesElementName")]
        [XmlIgnoreAttribute()]
        public ParmDataType[] ValuesElementName;

        public listof()
        {

        }

        /// <summary>
        /// Both arrays get values.Count slots, so Values[i] and ValuesElementName[i] stay paired as
        /// the serializer needs. For example, two strings with unsignedByte give the names
        /// {unsignedByte, unsignedByte}.
        /// </summary>
        public listof(ICollection<object> values, ParmDataType elementDataType)
        {
            Values = new object[values.Count];
            values.CopyTo(Values, 0);

            ValuesElementName = new ParmDataType[values.Count];
            for (int nIndex = 0; nIndex < values.Count; nIndex++)
                ValuesElementName[nIndex] = elementDataType;
        }

        /// <summary>
        /// Items start as null and are set through the indexer. A negative size makes array
        /// creation throw.
        /// </summary>
        public listof(Int64 size, ParmDataType elementDataType)
        {
            Values = new object[size];
            ValuesElementName = new ParmDataType[size];
            for (int nIndex = 0; nIndex < size; nIndex++)
                ValuesElementName[nIndex] = elementDataType;
        }

        // Define the indexer to allow client code to use [] notation.
        public object this[int index]
        {
            get { return Values[index]; }
            // Only Values changes; the name at that slot stays the one set at construction.
            set { Values[index] = value; }
        }

        [XmlIgnore]
        public Int32 Length { get { return (Values == null) ? 0 : Values.Length; } }

        public IEnumerator<ICoreXmlValue> GetEnumerator()
        {
            // With no names there is no type to report, so nothing is yielded even when Values has
            // items.
            if (Values == null || ValuesElementName == null || ValuesElementName.Length == 0)
                yield break; 
            
            // Every item is reported under the first name, so any later names that differ are
            // ignored here.
            ParmDataType dataType = ValuesElementName[0];
            foreach (var item in Values)
                yield return new data(item, dataType);
        }

        /// <summary>
        /// The class constraint is what allows the as cast. Null items and items of another type
        /// are skipped; for example, {"a", null, 5} read as string yields only "a".
        /// </summary>
        public IEnumerable<TElement> ValuesAsType<TElement>() where TElement : class
        {
            if (Values == null || ValuesElementName == null)
                yield break;

            foreach (var item in Values)
            {
                TElement obj = item as TElement;
                if (obj != null)
                    yield return obj;
            }
        }
    }
}
