/*
 * Describes one property definition of an object class. XmlSerializer can map the whole element
 * through the public fields. ReadXml reads only the id, name and type attributes, five of the flag
 * attributes and a uniqueProp child, and skips every other child. On that path the value fields,
 * propId and the remaining flags keep their defaults.
 */
using System;
using System.ComponentModel;
using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute("propertyDefn")]
    public class objectClassesObjectClassPropertyDefnsPropertyDefn
    {
        public uniqueProp uniqueProp;
        public object none;
        /// <summary>
        /// Value-type fields such as these have no null state, so XmlSerializer always writes them,
        /// using their defaults when they were never set.
        /// </summary>
        public bool boolean;

        public long unsignedLong;

        public long @long;

        public float @float;

        public double @double;

        /// <summary>
        /// Fields marked IsNullable are written with xsi:nil when null, while null reference fields
        /// without it are left out of the output.
        /// </summary>
        [XmlElementAttribute(DataType = "hexBinary", IsNullable = true)]
        public byte[] hexBinary;

        [XmlElementAttribute(IsNullable = true)]
        public string @string;

        [XmlElementAttribute(IsNullable = true)]
        public bits bits;

        [XmlElementAttribute("enum", IsNullable = true)]
        public XmlEnum @enum;

        [XmlElementAttribute(IsNullable = true)]
        public String date;

        [XmlElementAttribute(IsNullable = true)]
        public String time;

        [XmlElementAttribute(IsNullable = true)]
        public BACoid BACoid;

        [XmlElementAttribute(DataType = "integer", IsNullable = true)]
        public string unsignedByte;

        public short @short;

        [XmlElementAttribute(DataType = "integer", IsNullable = true)]
        public string unsignedShort;

        [XmlElementAttribute(DataType = "integer", IsNullable = true)]
        public string oid;

        public list list;

        public listof listof;

        public array array;

        public @struct @struct;

        [XmlElementAttribute(IsNullable = true)]
        public string objref;

        [XmlElementAttribute(IsNullable = true)]
        public attrref attrref;


        [XmlElementAttribute(IsNullable = true)]
        public object numeric;


        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string id;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string name;

        /// <summary>
        /// Filled in ReadXml by passing the type attribute text to
        /// uniquePropArrayPropTypeHelper.Parse.
        /// </summary>
        [XmlAttributeAttribute()]
        public uniquePropArrayPropType type;

        /// <summary>
        /// XmlSerializer writes the type attribute only when this is true; ReadXml sets type but
        /// never sets this field.
        /// </summary>
        [XmlIgnoreAttribute()]
        public bool typeSpecified;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool w;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool z;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool e;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool d;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool i;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool n;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool c;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool a;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool k;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool p;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool r;

        [XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool f;

        /// <summary>
        /// ReadXml does not read this attribute.
        /// </summary>
        [XmlAttributeAttribute(DataType = "integer")]
        public string propId;

        public void ReadXml(XmlReader reader)
        {
            reader.MoveToContent();
            // A missing attribute gives null for id or name.
            this.id = reader.GetAttribute("id");
            this.name = reader.GetAttribute("name");

            this.type = uniquePropArrayPropTypeHelper.Parse(reader.GetAttribute("type"));

            // Only w, c, z, n and i are read here. A missing one is set to false, which matches
            // its DefaultValue. A present one must be XML boolean text such as true, false, 1 or
            // 0, otherwise XmlConvert throws FormatException.
            string ww = reader.GetAttribute("w");
            string cc = reader.GetAttribute("c");
            string zz = reader.GetAttribute("z");
            string nn = reader.GetAttribute("n");
            string ii = reader.GetAttribute("i");

            if (ww != null)
                this.w = XmlConvert.ToBoolean(ww);
            else
                this.w = false;

            if (cc != null)
                this.c = XmlConvert.ToBoolean(cc);
            else
                this.c = false;

            if (zz != null)
                this.z = XmlConvert.ToBoolean(zz);
            else
                this.z=false;

            if (nn != null)
                this.n = XmlConvert.ToBoolean(nn);
            else
                this.n = false;

            if (ii != null)
                this.i = XmlConvert.ToBoolean(ii);
            else
                this.i = false;
 
            // Captured before ReadStartElement moves on. An empty <propertyDefn/> has no children
            // and no end tag, so the child loop and ReadEndElement are both skipped.
            bool isEmptyElement = reader.IsEmptyElement;

            reader.ReadStartElement("propertyDefn");
            if(!isEmptyElement)
            {
                // Walks the child elements in order. A later uniqueProp replaces an earlier one,
                // and every other child, including value elements like long or string, is skipped
                // whole.
                while (reader.IsStartElement())
                {
                    if (reader.LocalName == "uniqueProp")
                    {
                        this.uniqueProp = new uniqueProp();
                        this.uniqueProp.ReadXml(reader);
                    }
                    else
                        reader.Skip();
                }
                // Consumes the closing propertyDefn tag once no start element remains.
                reader.ReadEndElement();
            }
        }
    }

}
