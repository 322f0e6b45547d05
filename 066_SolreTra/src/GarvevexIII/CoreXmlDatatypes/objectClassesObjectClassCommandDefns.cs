/*
 * Wraps the command elements of an object class as an XmlCommand array, one entry per command
 * element.
 */
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class objectClassesObjectClassCommandDefns
    {
        [XmlElementAttribute("command")]
        public XmlCommand[] command;
    }
}
