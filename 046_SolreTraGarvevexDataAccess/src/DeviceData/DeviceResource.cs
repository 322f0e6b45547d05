using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using SolreTra.Garvevex.DataAccess.Resource;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
	/// <summary>
	/// Represents a version package resource.
	/// </summary>
	public class DeviceResource
	{
		internal DeviceResource(string key, FileOid fileOid, string name, string productCode, string version, IResourceLoadStrategy loadStrategy)
		{
			Key = key;
			FileOid = fileOid;
			Name = name;
			ProductCode = productCode;
			Version = ExtendedVersion.Parse(version);
			LoadStrategy = loadStrategy;
		}

		private static Regex BinFilePattern = new Regex(@"^(.+?)\.(\w+)\.(?:.+\.)?(\d+\.\d+\.\d+\.\d+)\.bin$", RegexOptions.IgnoreCase);
		private long _size = -1;

		internal static DeviceResource ParseVersionedResource(IResourceLoadStrategy strategy, string resourceName)
		{
			var match = BinFilePattern.Match(resourceName);

			if (!match.Success)
			{
				return null;
			}

			var fileType = match.Groups[2].Value;

			var fileOid = DetermineFileOid(fileType);

			// Unknown file types are not firmware images and are skipped.
			if (fileOid == FileOid.None)
			{
				return null;
			}

			var version = match.Groups[3].Value;

			var productCode = match.Groups[1].Value;

			// The key drops the version, so images of one product and type share it across
			// versions.
			var key = $"{productCode}.{fileType}";

			return new DeviceResource(key, fileOid, resourceName, productCode, version, strategy);
		}

		/// <summary>
		/// Based upon the specified file type, determines the corresponding FileOid for the resource.
		/// This assumes that for any FileOid are bound to a single file type; if not the last of
		/// the bound FileOid will be returned.
		/// </summary>
		/// <param name="fileType">The desired file type.</param>
		/// <returns>The matching FileOid; or FileOid.None, if no match found.</returns>
		public static FileOid DetermineFileOid(string fileType)
		{
			// Case-insensitive, so "MAIN" and "Main" are treated as main code.
			switch (fileType.ToLowerInvariant())
			{
				case "boot": return FileOid.BootCode;
				case "main": return FileOid.MainCode;
				case "radio": return FileOid.RadioCode;
				default: return FileOid.None;
			}
		}

		/// <summary>
		/// Gets the file oid of this resource.
		/// </summary>
		/// <value>
		/// The file oid.
		/// </value>
		public FileOid FileOid { get; private set; }

		/// <summary>
		/// Gets the key of this resource, i.e.
		/// A virtual path relative to the existing enterprise
		/// file structure
		/// </summary>
		/// <value>
		/// The key.
		/// </value>
		public string Key { get; private set; }

		/// <summary>
		/// Gets the name of this resource, i.e. the
		/// full virtual path
		/// </summary>
		/// <value>
		/// The full path.
		/// </value>
		public string Name { get; private set; }

		/// <summary>
		/// The device product code
		/// </summary>
		public string ProductCode { get; private set; }

		public ExtendedVersion Version { get; private set; }

		/// <summary>
		/// Gets the load strategy.
		/// </summary>
		/// <value>
		/// The load strategy.
		/// </value>
		public IResourceLoadStrategy LoadStrategy { get; set; }

		/// <summary>
		/// Gets the size of the uncompressed resource, or packed resource in bytes
		/// </summary>
		/// <remarks>
		/// <para>BEWARE: The base TIM library reports the size of the compressed file
		/// for the radio package but the full uncompressed size for main and boot packages.
		/// As a result we must always recalculate the resource size dynamically in this
		/// method rather than set the static package information during the constructor.</para>
		/// </remarks>
		/// <returns>
		/// The size of this resource in bytes
		/// </returns>
		public long Size
		{
			get
			{
				if (_size < 0)
				{
					_size = LoadStrategy.GetResourceSize(Name);
				}

				return _size;
			}
		}

		/// <summary>
		/// Gets the stream.
		/// </summary>
		/// <returns></returns>
		public Stream GetStream()
		{
			return LoadStrategy.GetStream(Name);
		}

		/// <summary>
		/// Gets the provisioning resource.
		/// </summary>
		/// <returns></returns>
		public ProvisioningResource GetProvisioningResource()
		{
			return new ProvisioningResource
			{
				ProductCode = ProductCode,
				MacAddress = 0,
				Version = Version,
				ImageType = this.FileOid.GetProvisioningImageType(),
				FileType="bin"
			};
		}

		/// <summary>
		/// Returns a flag indicating whether this instance is equal to another.
		/// </summary>
		/// <remarks>
		/// Two instances are equal if their file oid, key, name, product code and version are equal.
		/// </remarks>
		/// <param name="obj"></param>
		/// <returns></returns>
		public override bool Equals(object obj)
		{
			var resource = obj as DeviceResource;

			return resource != null
				&& FileOid == resource.FileOid
				&& Key == resource.Key
				&& Name == resource.Name
				&& ProductCode == resource.ProductCode
				&& EqualityComparer<ExtendedVersion>.Default.Equals(Version, resource.Version);
		}

		/// <summary>
		/// Gets the hash code for this resource, used for placing resource objects
		/// within hash tables and object dictionaries.
		/// </summary>
		/// <returns>32-bit hash code.</returns>
		public override int GetHashCode()
		{
			// Uses the same fields as Equals, so equal resources always hash the same.
			var hashCode = 391718883;
			hashCode = hashCode * -1521134295 + FileOid.GetHashCode();
			hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Key);
			hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Name);
			hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(ProductCode);
			hashCode = hashCode * -1521134295 + EqualityComparer<ExtendedVersion>.Default.GetHashCode(Version);
			return hashCode;
		}
	}
}
