/*
 * Parses and represents a five-part slash-separated provisioning identifier (model, MAC as a
 * decimal number, version, image type, file type), with value equality so instances can serve as
 * keys. ParseProvisioningIdentifier is the entry point for text, and it returns null instead of
 * throwing when any part is malformed.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace SolreTra.Tools.Garvevex.DeviceLoading.SABusProvisioning {
	public class ProvisioningResource : IEquatable<ProvisioningResource> {
		/// <summary>
		/// Each group needs at least one character. Because the first group is greedy, extra
		/// slashes land in the model name: "a/b/7/1.0/i/f" gives model "a/b".
		/// </summary>
		private static Regex ProvisioningIdentifierPattern = new Regex ("^(.+)/(.+)/(.+)/(.+)/(.+)$");

		internal static ProvisioningResource ParseProvisioningIdentifier (string identifier) {

			var m = ProvisioningIdentifierPattern.Match (identifier);
			if (!m.Success)
				return null;

			var modelName = m.Groups [1].Value;
			// The MAC segment must be a plain decimal number that fits in a uint. Hex such as
			// "0A1B" fails and yields null.
			if (!uint.TryParse (m.Groups [2].Value, out uint macAddress))
				return null;
			// Version.TryParse needs two to four numeric components, so "1" alone yields null.
			if (!Version.TryParse (m.Groups [3].Value, out Version version))
				return null;
			var imageType = m.Groups [4].Value;
			var fileType = m.Groups [5].Value;

			return new ProvisioningResource (modelName, macAddress, version, imageType, fileType);
		}

		public string ModelName { get; internal set; }
		public uint MacAddress { get; internal set; }
		public Version Version { get; internal set; }
		public string ImageType { get; internal set; }
		public string FileType { get; internal set; }

		public string Identifier => $"{ModelName}/{MacAddress}/{Version}/{ImageType}/{FileType}";
		/// <summary>
		/// Same shape as Identifier but with the MAC and version zeroed, so resources differing
		/// only in those share one key.
		/// </summary>
		public string VersionNeutralIdentifier => ModelName + "/0/0.0.0.0/" + ImageType + "/" + FileType;

		public override string ToString () {
			return Identifier;
		}

		public override bool Equals (object obj) {
			return Equals (obj as ProvisioningResource);
		}

		public bool Equals (ProvisioningResource other) {
			return other != null &&
				   ModelName == other.ModelName &&
				   MacAddress == other.MacAddress &&
				   EqualityComparer<Version>.Default.Equals (Version, other.Version) &&
				   ImageType == other.ImageType &&
				   FileType == other.FileType &&
				   Identifier == other.Identifier;
		}

		public override int GetHashCode () {
			// Mixes the same fields Equals compares, so equal resources hash alike. Multiplication
			// overflow simply wraps in the default unchecked context.
			var hashCode = -1169570760;
			hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode (ModelName);
			hashCode = hashCode * -1521134295 + MacAddress.GetHashCode ();
			hashCode = hashCode * -1521134295 + EqualityComparer<Version>.Default.GetHashCode (Version);
			hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode (ImageType);
			hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode (FileType);
			hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode (Identifier);
			return hashCode;
		}

		internal ProvisioningResource (string modelName, uint macAddress, Version version, string imageType, string fileType) {
			ModelName = modelName;
			MacAddress = macAddress;
			Version = version;
			ImageType = imageType;
			FileType = fileType;
		}
	}
}
