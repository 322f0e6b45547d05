namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute("object", Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class XmlCommandViewObject
    {
        /// <remarks/>
        [System.Xml.Serialization.XmlArray("commandDefns")]
        [System.Xml.Serialization.XmlArrayItem("command")]
        public XmlCommand[] Commands;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("ref")]
        public string Reference;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("classid", DataType = "integer")]
        public string ClassId;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("classVersion")]
        public string ClassVersion;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("itemCategory", DataType = "integer")]
        public string Category;
    }
}
