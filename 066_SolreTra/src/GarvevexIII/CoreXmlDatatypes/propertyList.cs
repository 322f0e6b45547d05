using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class propertyList
    {

        /// <remarks/>
        [XmlElement("object", typeof(propertyListObject))]
        [XmlElement("error", typeof(error))]
        public object Item;
    }
}
