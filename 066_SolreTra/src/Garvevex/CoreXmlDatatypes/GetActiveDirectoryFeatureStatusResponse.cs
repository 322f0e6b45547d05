/*
 * XML-serializable response in the Security web-services namespace that reports the Active
 * Directory authentication status as text, a single-sign-on flag and the default login domain.
 */
using System.Xml.Serialization;

namespace SolreTra.Garvevex.CoreXmlDatatypes
{
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/WebServices/Security", IsNullable = false)]
    public class GetActiveDirectoryFeatureStatusResponse
    {
        [XmlElement]
        public string ActiveDirectoryAuthenticationStatus;

        [XmlElement]
        public bool SSOStatus;

        [XmlElement]
        public string DefaultLoginDomain;
    }
}
