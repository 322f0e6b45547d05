namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute("commandView", Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [System.Xml.Serialization.XmlRootAttribute("commandView", Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class XmlCommandView
    {

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("object")]
        public XmlCommandViewObject Object;

        /// <remarks/>
        [System.Xml.Serialization.XmlElement("error")]
        public error Error;
    }
}
