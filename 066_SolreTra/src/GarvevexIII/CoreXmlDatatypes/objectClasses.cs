/*
 * XML container whose Items array holds objectClass and error elements in document order, so
 * callers must test each item's type.
 */
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class objectClasses
    {
        [XmlElementAttribute("objectClass", typeof(objectClassesObjectClass))]
        [XmlElementAttribute("error", typeof(error))]
        public object[] Items;
    }
}
