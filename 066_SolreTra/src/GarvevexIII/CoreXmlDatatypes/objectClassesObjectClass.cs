/*
 * Describes one object class in XML: its property, view and command definition blocks as child
 * elements, and its identity and options as attributes.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class objectClassesObjectClass
    {
        public objectClassesObjectClassPropertyDefns propertyDefns;
        public objectClassesObjectClassViewDefns viewDefns;
        public objectClassesObjectClassCommandDefns commandDefns;

        [XmlAttributeAttribute(DataType = "integer")]
        public string id;

        [XmlAttributeAttribute()]
        public string name;

        [XmlAttributeAttribute()]
        public decimal classVersion;

        [XmlAttributeAttribute(DataType = "integer")]
        public string superClassid;

        [XmlAttributeAttribute(DataType = "integer")]
        public string bacnetClassid;

        [XmlAttributeAttribute(DataType = "integer")]
        public String category;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(false)]
        public bool @internal;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(true)]
        public bool userCreatable = true;

        /// <summary>
        /// Each field initializer matches its DefaultValue, as userCreatable above does with true.
        /// XmlSerializer omits an attribute that holds its default, and a missing attribute reads
        /// back as that same value.
        /// </summary>
        [XmlAttributeAttribute(DataType = "integer")]
        [DefaultValueAttribute("0")]
        public string extensionView = "0";
    }
}
