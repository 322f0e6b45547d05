/*
 * Holds one planned device operation: its kind as an XML attribute, with its necessity and the
 * detail text explaining that necessity as XML elements.
 */
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Validation
{
    public class DeviceAction
    {
        [XmlAttribute]
        public OperationType Type { get; set; }
        [XmlElement]
        public NeccessityType Neccessity { get; set; }
        [XmlElement]
        public string Details { get; set; }
    }
}
