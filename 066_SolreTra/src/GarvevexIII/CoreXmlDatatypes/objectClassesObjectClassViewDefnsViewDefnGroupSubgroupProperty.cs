using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class objectClassesObjectClassViewDefnsViewDefnGroupSubgroupProperty
    {
        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string id;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string name;
    }
}
