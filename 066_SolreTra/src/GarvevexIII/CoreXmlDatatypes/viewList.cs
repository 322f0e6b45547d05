using System.ComponentModel;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class viewList
    {
        /// <remarks/>
        [XmlElement("viewDefns", typeof(viewListViewDefns))]
        [XmlElement("error", typeof(error))]
        public object Item;

        /// <remarks/>
        [XmlElementAttribute("object")]
        public @object DefaultView;
    }

    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class viewListViewDefns
    {
        /// <remarks/>
        [XmlElementAttribute("viewDefn")]
        public viewListViewDefnsViewDefn[] viewDefn;

        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string itemCategory;
    }

    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class viewListViewDefnsViewDefn
    {
        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string id;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string name;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(false)]
        public bool @default = false;

        /// <remarks/>
        [XmlAttributeAttribute()]
        [DefaultValueAttribute(false)]
        public bool active = false;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string reference;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string itemName;
    }
}
