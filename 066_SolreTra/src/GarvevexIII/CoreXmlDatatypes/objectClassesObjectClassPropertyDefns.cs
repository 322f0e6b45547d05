/*
 * Holds an object class's propertyDefn elements as an array; it can also be used as a root named
 * propertyDefns to read that block on its own.
 */
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace ="http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute("propertyDefns", Namespace ="http://solretra.com/GarvevexIII/2002/3/Core")]
    public class objectClassesObjectClassPropertyDefns
    {
        [XmlElementAttribute("propertyDefn")]
        public objectClassesObjectClassPropertyDefnsPropertyDefn[] propertyDefn;
    }
}
