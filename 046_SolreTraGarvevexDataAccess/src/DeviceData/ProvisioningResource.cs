/*
 * Parses and rebuilds five-part slash-separated resource identifiers. It also checks a collection
 * for a resource of the same product, image and file type at an equal or higher version.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
	public class ProvisioningResource
	{
		/// <summary>
		/// Every group is greedy, so extra slashes end up in the first group: "a/b/7/v/img/bin"
		/// would give ProductCode "a/b" if the version part parses.
		/// </summary>
		private static Regex ProvisioningIdentifierPattern = new Regex(@"^(.+)/(.+)/(.+)/(.+)/(.+)$");

		/// <summary>
		/// Returns null when the pattern does not match, the second part is not a ushort or the
		/// third fails ExtendedVersion.TryParse.
		/// </summary>
		public static ProvisioningResource ParseProvisioningIdentifier(string identifier)
		{
			var match = ProvisioningIdentifierPattern.Match(identifier);
			if (!match.Success)
			{
				return null;
			}

			var productCode = match.Groups[1].Value;
			ushort macAddress;
			if (!ushort.TryParse(match.Groups[2].Value, out macAddress))
			{
				return null;
			}

			ExtendedVersion version;
			if (!ExtendedVersion.TryParse(match.Groups[3].Value, out version))
			{
				return null;
			}

			var imageType = match.Groups[4].Value;
			var fileType = match.Groups[5].Value;

			return new ProvisioningResource
			{
				ProductCode = productCode,
				MacAddress = macAddress,
				Version = version,
				ImageType = imageType,
				FileType = fileType
			};
		}

		internal ProvisioningResource()
		{
		}

		public string ProductCode { get; internal set; }
		public ushort MacAddress { get; internal set; }
		public ExtendedVersion Version { get; internal set; }
		public string ImageType { get; internal set; }
		public string FileType { get; internal set; }

		public string Identifier
		{
			get
			{
				return string.Format("{0}/{1}/{2}/{3}/{4}", ProductCode, MacAddress, Version.ToString(), ImageType, FileType);
			}
		}

		public string VersionNeutralIdentifier
		{
			get
			{
				return ProductCode + "/0/0.0.0.0/" + ImageType + "/" + FileType;
			}
		}

		public override string ToString()
		{
			return Identifier;
		}
	}

	public static class ProvisioningResourceExtensions
	{
		/// <summary>
		/// Matches on the version-neutral identifier, so MacAddress is ignored. The result is true
		/// if any match has Version &gt;= value.Version, and false for an empty collection.
		/// </summary>
		public static bool ContainsSameOrNewerVersion(this IEnumerable<ProvisioningResource> data, ProvisioningResource value)
		{
			return data.Any(searchValue => searchValue.VersionNeutralIdentifier == value.VersionNeutralIdentifier && searchValue.Version >= value.Version);
		}
	}
}
