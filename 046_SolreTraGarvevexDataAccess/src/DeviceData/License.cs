/*
 * One License element read by XmlSerializer: the version attribute fills Version and the element's
 * own text fills Feature.
 */
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
    [System.SerializableAttribute()]
    public class License
    {
        /// <remarks/>
        [XmlAttribute("version")]
        public string Version { get; set; }

        /// <remarks/>
        [XmlText()]
        public string Feature { get; set; }
    }
}
