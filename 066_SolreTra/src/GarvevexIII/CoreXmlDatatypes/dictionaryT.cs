/*
 * One t entry of a dictionary: an integer id attribute kept as a string, plus the element's text
 * content.
 */
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class dictionaryT
    {
        [XmlAttributeAttribute(DataType = "integer")]
        public string id;

        [XmlTextAttribute()]
        public string Value;
    }

}
