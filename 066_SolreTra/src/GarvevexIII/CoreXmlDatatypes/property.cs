/*
 * Models one property element of the core XML. The id, status, priority and reliability are kept
 * as integer text and parsed on demand by typed getters, the five flags are kept as booleans, and
 * the value is held as a data child. Static factories build a property from a ClassAttr and a
 * typed value, and ReadXml fills the same fields from an XmlReader, reading the attributes first
 * and then only the data child.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;

using SolreTra.Garvevex;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <summary>
    /// A property of an object: &lt;property id="85" status="0" w="true" ...&gt;&lt;data&gt;...&lt;/data&gt;&lt;/property&gt;.
    /// The flags w, c, z, n and f are the attribute properties of its display data.
    /// </summary>
    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot(Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = false)]
    public class property : ICoreXmlValue
    {
        public data data;

        [XmlAttribute(DataType = "integer")]
        public string id;

        [XmlAttribute(DataType = "integer")]
        public string status;

        [XmlAttribute(DataType = "integer")]
        public string priority;

        [XmlAttribute(DataType = "integer")]
        public string reliability;

        [XmlAttribute]
        public bool w;

        [XmlAttribute]
        public bool c;

        [XmlAttribute]
        public bool z;

        [XmlAttribute]
        public bool n;

        [XmlAttribute]
        public bool f;

        public property()
        {
        }

        public property(ClassAttr attr, data value)
        {
            // The id is the attribute's numeric value as text; for example, a ClassAttr of 85
            // gives id "85", which ClassAttr parses back.
            id = ((ushort)attr).ToString();
            data = value;
        }

        public property(ClassAttr attr, object value, ParmDataType dataType)
            : this(attr, new data(value, dataType))
        {
        }

        public static property FromString(ClassAttr attr, string value) { return new property(attr, new data(value, ParmDataType.@string)); }

        public static property FromUInt32(ClassAttr attr, uint value) { return new property(attr, data.FromUInt32(value)); }

        public static property FromEnum(ClassAttr attr, ushort value) { return new property(attr, data.FromEnum(value)); }

        public static property FromEnum(ClassAttr attr, uint set, ushort value) { return new property(attr, data.FromEnum(set, value)); }

        public static property FromSingle(ClassAttr attr, float value) { return new property(attr, data.FromSingle(value)); }

        public static property FromBoolean(ClassAttr attr, bool value) { return new property(attr, data.FromBoolean(value)); }

        public static property FromListOf(ClassAttr attr, listof value) { return new property(attr, data.FromListOf(value)); }

        public static property FromList(ClassAttr attr, list value) { return new property(attr, data.FromList(value)); }

        /// <summary>
        /// The values are copied into a new array in the collection's order; arrayType becomes the
        /// property's data type and elementDataType the type of each element.
        /// </summary>
        public static property FromArray(ClassAttr attr, ICollection<object> values, ParmDataType arrayType, ParmDataType elementDataType)
        {
            var elements = new object[values.Count];
            values.CopyTo(elements, 0);
            return new property(attr, new data(new array(elements, elementDataType), arrayType));
        }

        [XmlIgnore]
        public ClassAttr ClassAttr
        {
            // ushort.Parse throws on a missing id, on non-numeric text and on values above 65535.
            get { return (ClassAttr)ushort.Parse(id); }
        }

        [XmlIgnore]
        public bool HasData
        {
            get { return data != null; }
        }

        [XmlIgnore]
        public data Data
        {
            get { return data; }
        }

        [XmlIgnore]
        public ParmDataType DataType
        {
            get { return data == null ? ParmDataType.none : data.DataType; }
        }

        [XmlIgnore]
        object ICoreXmlValue.DataValue { get { return data == null ? null : data.Value; } }

        [XmlIgnore]
        public AttributeCategory AttributeCategory
        {
            get { return data == null ? AttributeCategory.Default : data.AttributeCategory; }
        }

        /// <summary>The status of the property; a property without a status attribute is Ok.</summary>
        [XmlIgnore]
        public Status Status
        {
            // A present status goes through the same ushort.Parse rules, so text outside 0..65535
            // throws rather than falling back to Ok.
            get { return string.IsNullOrEmpty(status) ? Status.Ok : (Status)ushort.Parse(status); }
        }

        /// <summary>The priority of the present value; none when the attribute is absent.</summary>
        [XmlIgnore]
        public Priority Priority
        {
            // For example, priority="1" gives Priority.Highest; numbers without a named member are
            // still cast.
            get { return string.IsNullOrEmpty(priority) ? Priority.None : (Priority)ushort.Parse(priority); }
        }

        [XmlIgnore]
        public Reliability Reliability
        {
            get { return string.IsNullOrEmpty(reliability) ? Reliability.NoFaultDetected : (Reliability)ushort.Parse(reliability); }
        }

        /// <summary>Hand-written reader of a property element and its data child.</summary>
        public void ReadXml(XmlReader reader)
        {
            // Attributes are read before ReadStartElement because once the reader moves past the
            // start tag they can no longer be read.
            reader.MoveToContent();
            id = reader.GetAttribute("id");
            status = reader.GetAttribute("status");
            priority = reader.GetAttribute("priority");
            reliability = reader.GetAttribute("reliability");
            // Only the exact text "true" sets a flag; "1" or "True" leave it false.
            w = reader.GetAttribute("w") == "true";
            c = reader.GetAttribute("c") == "true";
            z = reader.GetAttribute("z") == "true";
            n = reader.GetAttribute("n") == "true";
            f = reader.GetAttribute("f") == "true";

            // Must be taken before ReadStartElement: an empty <property/> has no end tag, so
            // ReadEndElement is called only when there is content.
            bool isEmpty = reader.IsEmptyElement;
            // ReadStartElement compares the qualified name, so a prefixed property element throws
            // an XmlException.
            reader.ReadStartElement("property");
            if (!isEmpty)
            {
                // Loops over child elements: IsStartElement skips whitespace first, children other
                // than data are skipped whole, and a second data child replaces the first.
                while (reader.IsStartElement())
                {
                    if (reader.IsStartElement("data"))
                    {
                        data = new data();
                        // The loop advances only if data.ReadXml consumes the whole data element,
                        // end tag included.
                        data.ReadXml(reader);
                    }
                    else
                    {
                        reader.Skip();
                    }
                }
                reader.ReadEndElement();
            }
        }
    }
}
