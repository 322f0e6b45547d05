using System.ComponentModel;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class propertyListObject
    {
        /// <remarks/>
        [XmlElementAttribute("property")]
        public propertyListObjectProperty[] property;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string @ref;

        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string classid;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public decimal classVersion;

        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string itemCategory;
    }

    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class propertyListObjectProperty
    {
        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string id;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string name;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public propertyListType use;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(false)]
        public bool @default = false;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public ParmDataType type;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string label;
    }
}
