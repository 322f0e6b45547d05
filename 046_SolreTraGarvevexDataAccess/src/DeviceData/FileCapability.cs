using System.Globalization;
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
	public class FileCapability
	{
		/// <summary>
		/// Gets or sets the raw value of the FileOid attribute.
		/// </summary>
		[XmlAttribute("id")]
		public string RawFileOid { get; set; }

		/// <summary>
		/// Gets a FileOid equivalent of the raw value, or None.
		/// </summary>
		public FileOid FileOid
		{
			get
			{
				uint fileOidInt;

				// NumberStyles.None rejects signs, spaces and separators, so anything other than
				// plain digits becomes FileOid.None.
				if (uint.TryParse(RawFileOid, NumberStyles.None, CultureInfo.InvariantCulture, out fileOidInt))
				{
					return (FileOid)fileOidInt;
				}
				else
				{
					return FileOid.None;
				}
			}
		}

		[XmlAttribute("limit")]
		public long FileSizeLimit { get; set; }

		/// <summary>
		/// Gets or sets the raw minimum version string.
		/// </summary>
		[XmlAttribute("minimumVersion")]
		public string RawMinimumVersion { get; set; }

		/// <summary>
		/// A missing or unparsable version reads as ExtendedVersion.Zero.
		/// </summary>
		public ExtendedVersion MinimumVersion
		{
			get
			{
				ExtendedVersion version;

				if (ExtendedVersion.TryParse(RawMinimumVersion, out version))
				{
					return version;
				}
				else
				{
					return ExtendedVersion.Zero;
				}
			}
		}
	}
}
