/*
 * Binds an XML element's minimumVersion attribute and text content, and exposes them as typed
 * values that fall back to defaults when parsing fails.
 */
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
	public class ProvisioningCapability
	{
		[XmlAttribute("minimumVersion")]
		public string RawMinimumVersion { get; set; }

		[XmlText]
		public string RawProvisioningCapabilityValue { get; set; }

		public ExtendedVersion MinimumVersion
		{
			get
			{
				ExtendedVersion extendedVersion;
				if (ExtendedVersion.TryParse(RawMinimumVersion, out extendedVersion))
				{
					return extendedVersion;
				}

				return ExtendedVersion.Zero;
			}
		}

		/// <summary>
		/// Null, empty or non-ushort text gives NotSupported; any parsed number is cast, even one
		/// matching no named member.
		/// </summary>
		public ProvisioningCapabilityValue ProvisioningCapabilityValue
		{
			get
			{
				ushort result;
				if (ushort.TryParse(RawProvisioningCapabilityValue, out result))
				{
					return (ProvisioningCapabilityValue) result;
				}

				return ProvisioningCapabilityValue.NotSupported;
			}
		}
	}
}
