/*
 * Root of a package's licenses.xml, one array item per License element; DeviceCache skips packages
 * lacking a readable file.
 */
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
    [System.SerializableAttribute()]
    [XmlRootAttribute("Licenses")]
    public class Licenses
    {
        /// <remarks/>
        [XmlElement("License")]
        public License[] License
        {
            get;
            set;
        }
    }
}
