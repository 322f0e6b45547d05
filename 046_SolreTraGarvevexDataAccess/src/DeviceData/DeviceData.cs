using System.Collections.Generic;
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
	/// <summary>
	/// Device data
	/// </summary>
	[XmlRoot("Hardware")]
	public class DeviceData
	{
		/// <summary>
		/// Creates a new instance of the DeviceData object
		/// </summary>
		public DeviceData()
		{
		}

		/// <summary>
		/// Gets or sets the controller device
		/// </summary>
		public Device FieldController { get; set; }

		/// <summary>
		/// Gets or sets the communication port
		/// </summary>
		[XmlElement(ElementName = "CommunicationPort")]
		public List<CommunicationPort> CommunicationPorts { get; set; }
	}
}
