using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
    /// <summary>
    /// Generic Interface version information
    /// </summary>
    [XmlRootAttribute("Interface", Namespace = "urn:SolreTra:Tools:Garvevex:Modeling:Devices")]
    public class GenericInterface
    {
        /// <summary>
        /// Creates a new instance of the GenericInterface class
        /// </summary>
		public GenericInterface()
        {
        }

        /// <summary>
        /// Gets or sets the interface name.
        /// </summary>
        /// <value>
        /// The interface name.
        /// </value>
        [XmlAttributeAttribute(AttributeName = "name")]
        public string InterfaceName { get; set; }

        /// <summary>
        /// Gets or sets the interface revision.
        /// </summary>
        /// <value>
        /// The interface revision.
        /// </value>
		[XmlAttributeAttribute(AttributeName = "revision")]
		public long InterfaceRevision { get; set; }
	}
}
