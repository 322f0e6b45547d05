/*
 * XML element holding an integer set attribute, kept as a string, and a list of t entries that
 * each pair an integer id with text.
 */
using System;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace="http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace="http://solretra.com/GarvevexIII/2002/3/Core", IsNullable=false)]
    public class dictionary
    {	
        [XmlElementAttribute("t")]
        public dictionaryT[] t;

        [XmlAttributeAttribute(DataType="integer")]
        public String set;
    }
}
