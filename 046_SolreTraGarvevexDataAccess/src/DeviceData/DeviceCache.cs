using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;
using SolreTra.Garvevex.DataAccess.Package;
using SolreTra.Garvevex.DataAccess.Resource;
using SolreTra.Garvevex.DataAccess.Util;
using TraceLevel = System.Diagnostics.TraceLevel;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
	/// <summary>
	/// A cache of all unique field devices used to provision the network or provision single node.
	/// </summary>
	public class DeviceCache : IDeviceCache
	{
		/// <summary>
		/// Only archives whose resource name ends with this extension are read as packages; the
		/// check is case-sensitive, so ".ZIP" entries are skipped.
		/// </summary>
		private const string PackageExtension = ".zip";
		private const string PrimitivesFile = "primitives.xml";
		private const string MetadataFile = "meta.xml";
		private const string GenericInterfaceFile = "device-info.xml";
		private const string LicenseFile = "licenses.xml";
		private const string DeviceDataFileExtension = ".xml";
		private const string DisplayNameWildcard = "X";

		/// <summary>
		/// Matches the run of trailing wildcard characters in a display name, so each one can
		/// become a single-digit pattern.
		/// </summary>
		private static readonly Regex DisplayNameWildcardPattern = new Regex($"{DisplayNameWildcard}+$");

		/// <summary>
		/// Stays null until first use; EnsureDeviceCacheIsInitialized fills it once from the load
		/// strategy.
		/// </summary>
		private IList<DevicePackage> packages;

		/// <summary>
		/// The Field Device PackagesByProductCode
		/// </summary>
		private readonly IDictionary<string, IList<DevicePackage>> PackagesByModel =
			new Dictionary<string, IList<DevicePackage>>();

		private readonly IResourceLoadStrategy directoryLoadStrategy;

		private IPackageValidator validator;

		internal IPackageValidator PackageValidator
		{
			// Falls back to a default PackageValidator on first read unless a validator was
			// assigned before that.
			get => LazyInitializer.EnsureInitialized(ref validator, () => new PackageValidator());
			set => validator = value;
		}

		/// <summary>
		/// Creates a new instance of DeviceCache
		/// </summary>
		public DeviceCache(IResourceLoadStrategy resourceLoadStrategy)
		{
			directoryLoadStrategy = resourceLoadStrategy;
		}

		/// <summary>
		/// Gets all packages stored in the cache.
		/// </summary>
		/// <param name="packageType">The package type</param>
		/// <returns>Enumerable List of DevicePackage based on the packageType</returns>
		public IEnumerable<DevicePackage> GetPackages(PackageType? packageType = null)
		{
			EnsureDeviceCacheIsInitialized();

			if (packageType.HasValue)
			{
				// Equals on a boxed enum against a nullable of the same type compares values, so
				// only packages of the requested type pass.
				return packages.Where(package => package.PackageInfo.PackageType.Equals(packageType));
			}
			return packages;
		}

		private IList<DevicePackage> InitializeDeviceCache()
		{
			var zipResources = directoryLoadStrategy
				.GetAllResources()
				.Where(resource => resource.EndsWith(PackageExtension));

			// Count() enumerates the filtered resources once more just to size the list; the loop
			// below enumerates them again.
			IList<DevicePackage> cachedPackage = new List<DevicePackage>(zipResources.Count());

			foreach (var packageResource in zipResources)
			{
				// The stream is handed over as a factory, so the zip strategy can reopen the
				// archive whenever it needs it instead of holding one stream.
				Func<Stream> streamFunc = () => directoryLoadStrategy.GetStream(packageResource);
				var devicePackage = BuildDevicePackage(streamFunc);
				// Packages that fail to parse or validate come back as null and are dropped
				// without error, so a bad archive never stops the cache from loading.
				if (devicePackage != null)
				{
					devicePackage.ResourcePath = packageResource;
					cachedPackage.Add(devicePackage);
				}
			}

			return cachedPackage;
		}


		/// <summary>
		/// Will update the cache with newly added packages such as in the instance of a new spidc
		/// or spidr
		/// </summary>
		/// <param name="zipPackageList">zip package list</param>
		/// <returns>List of failed package List <see cref="string"/></returns>
		public IList<string> UpdateCache(IEnumerable<string> zipPackageList)
		{
			IList<string> failedPackages = new List<string>();

			Func<Stream> streamFunc = null;

			// Locks the memo, not the package list; the same lock guards the memo rebuild in
			// GetPackagesByProductCode.
			lock (PackagesByModel)
			{
				foreach (var packageResource in zipPackageList)
				{
					try
					{
						// The closure captures the loop variable, which in C# 5 and later is a
						// fresh copy for each iteration.
						streamFunc = () => directoryLoadStrategy.GetStream(packageResource);

						var devicePackage = BuildDevicePackage(streamFunc);
						// A duplicate has the same package name and build number as a cached
						// package; it is reported as failed rather than added a second time.
						if (devicePackage != null && !isAnExistingPackage(devicePackage))
						{
							// packages is null if the cache has not been initialised yet;
							// isAnExistingPackage above calls GetPackages first, which initialises
							// it.
							packages = new List<DevicePackage>(packages) { devicePackage };
						}
						else
						{
							failedPackages.Add(packageResource);
						}
					}
					catch (FileNotFoundException ex)
					{
						failedPackages.Add(packageResource);
						Trace.WriteLine(TraceLevel.Error, ex, typeof(DeviceCache), nameof(UpdateCache));
					}
				}

				// Every product-code lookup is rebuilt on next use so it can include the added
				// packages.
				PackagesByModel.Clear();
			}

			return failedPackages;
		}

		private bool isAnExistingPackage(DevicePackage package)
		{
			var name = package.PackageInfo.Name;
			return GetPackagesByName(name).Any(x =>
				x.PackageInfo.BuildNumber.Equals(package.PackageInfo.BuildNumber));
		}

		/// <summary>
		/// Order matters: metadata first, then validation, then licenses. A missing or unreadable
		/// meta.xml or licenses.xml rejects the package, while device data and the generic
		/// interface may be absent and stay null.
		/// </summary>
		private DevicePackage BuildDevicePackage(Func<Stream> packageStreamFunc)
		{
			var loadStrategy = new ZipResourceLoadStrategy(packageStreamFunc);

			var packageInfo = ParsePackageInfo(loadStrategy);
			if (packageInfo == null)
			{
				return null;
			}

			if (!PackageValidator.Validate(loadStrategy, packageInfo))
			{
				return null;
			}

			var licenses = ParseLicenseData(loadStrategy);
			if (licenses == null)
			{
				return null;
			}

			try
			{
				// Device data parsing has no catch of its own, so an unreadable device file is
				// caught here and rejects the whole package.
				var deviceData = ParseDeviceData(loadStrategy);
				var genericInterface = ParseGenericInterface(loadStrategy);

				return new DevicePackage(packageInfo, deviceData, genericInterface, licenses, loadStrategy);
			}
			catch (Exception e)
			{
				Trace.WriteLine(TraceLevel.Error, e, typeof(DeviceCache), nameof(BuildDevicePackage));
				return null;
			}
		}

		private PackageInfo ParsePackageInfo(ZipResourceLoadStrategy packageLoadStrategy)
		{
			try
			{
				// A missing file yields null rather than an exception, so the caller can treat it
				// as "not a package".
				if (!packageLoadStrategy.HasResource(MetadataFile))
				{
					return null;
				}

				using (var primitivesStream = packageLoadStrategy.GetStream(MetadataFile))
				{
					XmlSerializer serializer = new XmlSerializer(typeof(PackageInfo));

					return serializer.Deserialize(primitivesStream) as PackageInfo;
				}
			}
			catch (Exception e)
			{
				Trace.WriteLine(TraceLevel.Error, e, typeof(DeviceCache), nameof(ParsePackageInfo));
				return null;
			}
		}

		private GenericInterface ParseGenericInterface(ZipResourceLoadStrategy packageLoadStrategy)
		{
			try
			{
				// The generic interface is optional; a package without device-info.xml gets a null
				// GenericInterface.
				if (!packageLoadStrategy.HasResource(GenericInterfaceFile))
				{
					return null;
				}

				using (var primitivesStream = packageLoadStrategy.GetStream(GenericInterfaceFile))
				{
					XmlSerializer serializer = new XmlSerializer(typeof(GenericInterface));

					return serializer.Deserialize(primitivesStream) as GenericInterface;
				}
			}
			catch (Exception e)
			{
				Trace.WriteLine(TraceLevel.Error, e, typeof(DeviceCache), nameof(ParseGenericInterface));
				return null;
			}
		}

		private Licenses ParseLicenseData(ZipResourceLoadStrategy packageLoadStrategy)
		{
			try
			{
				if (!packageLoadStrategy.HasResource(LicenseFile))
				{
					return null;
				}

				using (var primitivesStream = packageLoadStrategy.GetStream(LicenseFile))
				{
					XmlSerializer serializer = new XmlSerializer(typeof(Licenses));

					return serializer.Deserialize(primitivesStream) as Licenses;
				}
			}
			catch (Exception e)
			{
				Trace.WriteLine(TraceLevel.Error, e, typeof(DeviceCache), nameof(ParseLicenseData));
				return null;
			}
		}

		/// <summary>
		/// Uses the first .xml entry that is not one of the known metadata files as the device
		/// description. Names are compared lower-cased but the extension check is case-sensitive.
		/// Returns null when no such entry exists.
		/// </summary>
		private DeviceData ParseDeviceData(ZipResourceLoadStrategy packageLoadStrategy)
		{
			var dispatchFileName =
				packageLoadStrategy.GetResources(string.Empty
				).FirstOrDefault(
					x => !x.ToLower().Equals(PrimitivesFile)
						&& !x.ToLower().Equals(MetadataFile)
						&& !x.ToLower().Equals(GenericInterfaceFile)
						&& !x.ToLower().Equals(LicenseFile)
						&& x.EndsWith(DeviceDataFileExtension));

			if (string.IsNullOrEmpty(dispatchFileName))
			{
				return null;
			}

			using (var primitivesStream = packageLoadStrategy.GetStream(dispatchFileName))
			{
				XmlSerializer serializer = new XmlSerializer(typeof(DeviceData));

				return serializer.Deserialize(primitivesStream) as DeviceData;
			}
		}

		private void EnsureDeviceCacheIsInitialized()
		{
			LazyInitializer.EnsureInitialized(ref packages, InitializeDeviceCache);
		}

		/// <summary>
		/// Finds the device package based on the giving product code and versions (optional)
		/// </summary>
		/// <param name="productCode">Product code of the field device package to search for </param>
		/// <param name="deviceFamily">Device Family</param>
		/// <param name="deviceVersion">Device Version</param>
		/// <returns>A <see cref="DevicePackage"/>  based on the product code input</returns>
		public DevicePackage GetLatestPackageByProductCodeAndVersions(string productCode, byte? deviceFamily, byte? deviceVersion = null)
		{
			return GetLatestPackage(GetPackagesByProductCode(productCode), deviceFamily, deviceVersion);
		}

		/// <summary>
		/// Finds the device package based on the giving product code
		/// </summary>
		/// <param name="productCode">Product code of the field device package to search for </param>
		/// <returns>A <see cref="DevicePackage"/>  based on the product code input</returns>
		public DevicePackage GetLatestPackageByProductCode(string productCode)
		{
			// Packages without device data are skipped; the highest build number wins, and the
			// later build time breaks a tie.
			return GetPackagesByProductCode(productCode)
				.Where(package => package.DeviceData != null)
				.OrderByDescending(package => package.PackageInfo.BuildNumber)
				.ThenByDescending(package => package.PackageInfo.BuildDateTime)
				.FirstOrDefault();
		}

		/// <summary>
		/// Gets the resources for the package for the given product with matching display names
		/// </summary>
		/// <param name="productCode">Product code of the field device package to search for </param>
		/// <param name="deviceFamily">Device Family</param>
		/// <param name="deviceVersion">Device Version</param>
		/// <returns>An Enumerable of DeviceResource objects</returns>
		public IEnumerable<DeviceResource> GetPossibleResourcesByProductCode(string productCode, byte? deviceFamily, byte? deviceVersion = null)
		{
			var package = GetLatestPackageByProductCodeAndVersions(productCode, deviceFamily, deviceVersion);
			if (package?.DeviceData == null)
			{
				return Enumerable.Empty<DeviceResource>();
			}

			// Get all of the resources for this package
			var displayName = package.DeviceData.FieldController.DisplayName;

			// The trailing wildcards become digit patterns; for example "ABC-XX" becomes
			// "ABC-\d\d". The pattern is not anchored, so it matches anywhere within the product
			// code.
			var fullDisplayNamePattern = DisplayNameWildcardPattern.Replace(displayName,
				x => x.Value.Replace(DisplayNameWildcard, @"\d"));

			var displayNameRegex = new Regex(fullDisplayNamePattern);

			// Only firmware images whose name fits the versioned .bin pattern and a known file
			// type are returned.
			return package.LoadStrategy.GetAllResources()
				.Select(resourceName => DeviceResource.ParseVersionedResource(package.LoadStrategy, resourceName))
				.Where(resource => resource != null && displayNameRegex.IsMatch(resource.ProductCode));
		}

		/// <summary>
		/// Gets the packages by product code.
		/// </summary>
		/// <param name="productCode">The device code to search by.</param>
		/// <returns>packages for the given product code</returns>
		private IEnumerable<DevicePackage> GetPackagesByProductCode(string productCode)
		{
			IList<DevicePackage> packagesByDevice;

			lock (PackagesByModel)
			{
				// The first lookup for a code scans every package and keeps the read-only result;
				// later lookups reuse it until UpdateCache clears the memo.
				if (!PackagesByModel.TryGetValue(productCode, out packagesByDevice))
				{
					var allPackages = GetPackages();

					var matchingPackages = new List<DevicePackage>();

					foreach (var package in allPackages)
					{
						if (GetProductCodesFromPackage(package).Contains(productCode))
						{
							matchingPackages.Add(package);
						}
					}

					packagesByDevice = matchingPackages.AsReadOnly();

					PackagesByModel[productCode] = packagesByDevice;
				}
			}

			return packagesByDevice;
		}

		/// <summary>
		/// Gets the product codes from a package
		/// </summary>
		/// <param name="package">The package to search on.</param>
		/// <returns>Enumerable list of product codes <see cref="IEnumerable{T}"/></returns>
		private IEnumerable<string> GetProductCodesFromPackage(DevicePackage package)
		{
			// A package's product codes are the text before the first dot of each .bin entry, plus
			// the device's code number when one is present.
			var resources = package.LoadStrategy.GetAllResources()
				.Where(resource => IsBinFile(resource))
				.Select(resource => GetProductCodeFromName(resource));

			foreach (var resource in resources)
			{
				yield return resource;
			}

			var codeNumber = package.DeviceData?.FieldController?.CodeNumber;
			if (codeNumber != null)
			{
				yield return codeNumber;
			}
		}

		private bool IsBinFile(string resource)
		{
			return resource.EndsWith(".bin", StringComparison.OrdinalIgnoreCase);
		}

		private string GetProductCodeFromName(string resource)
		{
			// For example "1234.main.1.2.3.4.bin" gives "1234".
			return resource.Split(StringUtil.DotSeparator)[0];
		}

		/// <summary>
		/// Finds the device package based on the current build date and device name
		/// </summary>
		/// <param name="name">Device name of the field device package to search for </param>
		/// <returns>A <see cref="DevicePackage"/>  based on the device name input</returns>
		public DevicePackage GetLatestPackageByName(string name)
		{
			return GetLatestPackage(GetPackagesByName(name));
		}

		/// <summary>
		/// Gets packages by their name
		/// </summary>
		/// <param name="name">The package name to search by.</param>
		/// <returns></returns>
		private IEnumerable<DevicePackage> GetPackagesByName(string name)
		{
			// Exact, case-sensitive match on the package name.
			return GetPackages().Where(package => package.PackageInfo.Name == name);
		}

		/// <summary>
		/// Finds the device package based on the current build date and device name
		/// </summary>
		/// <param name="packages">A sequence of device packages</param>
		/// <param name="deviceFamily">Device Family</param>
		/// <param name="deviceVersion">Device Version</param>
		/// <returns>A <see cref="DevicePackage"/>  based on the device name input</returns>
		private static DevicePackage GetLatestPackage(IEnumerable<DevicePackage> packages, byte? deviceFamily = null, byte? deviceVersion = null)
		{
			IOrderedEnumerable<DevicePackage> packageResult;
			// With neither family nor version given, only packages with no device data, or whose
			// controller has no ACS and no DMCS version, are eligible.
			if (deviceFamily == null && deviceVersion == null)
			{
				packageResult = packages.Where(package => package.DeviceData == null || (!package.DeviceData.FieldController.AcsVersion.HasValue
					&& !package.DeviceData.FieldController.DmcsVersion.HasValue))
					.OrderByDescending(package => package.PackageInfo.BuildNumber)
					.ThenByDescending(package => package.PackageInfo.BuildDateTime);
			}
			else if (deviceVersion == null)
			{
				// With only a family given, the device version is ignored and the family is
				// matched against the DMCS version.
				packageResult = packages.Where(package =>
						package.DeviceData != null && DeviceInfo.IsSameDeviceFamily(
							package.DeviceData.FieldController.DmcsVersion, deviceFamily))
					.OrderByDescending(package => package.PackageInfo.BuildNumber)
					.ThenByDescending(package => package.PackageInfo.BuildDateTime);
			}
			else
			{
				// Both must match: the ACS version equals the device version and the DMCS version
				// is in the same family.
				packageResult = packages.Where(package =>
						package.DeviceData != null && package.DeviceData.FieldController.AcsVersion == deviceVersion
						&& DeviceInfo.IsSameDeviceFamily(package.DeviceData.FieldController.DmcsVersion, deviceFamily))
					.OrderByDescending(package => package.PackageInfo.BuildNumber)
					.ThenByDescending(package => package.PackageInfo.BuildDateTime);
			}

			// Null when no package qualifies.
			return packageResult.FirstOrDefault();
		}

		/// <summary>
		/// Gets the latest device package with the supplied generic interface and at a supplied revision.
		/// </summary>
		/// <param name="genericInterfaceName">name of the generic interface</param>
		/// <param name="revision">The target revision</param>
		/// <returns>A <see cref="DevicePackage"/>  based on the product code and revision</returns>
		public DevicePackage GetLatestGenericInterfacePackage(string genericInterfaceName, long revision)
		{
			EnsureDeviceCacheIsInitialized();

			// Only an empty or null name throws here; the helper's own check is never reached from
			// this path.
			var package = !string.IsNullOrEmpty(genericInterfaceName)
						? GetGenericInterfaceAtRevisionOrNewer(packages, genericInterfaceName, revision)
						: throw new ArgumentNullException(nameof(genericInterfaceName));

			return package;
		}

		/// <summary>
		/// Gets the device package with the supplied generic interface and exact revision
		/// </summary>
		/// <param name="genericInterfaceName">name of the generic interface</param>
		/// <param name="revision">The target revision</param>
		/// <returns>A <see cref="DevicePackage"/>  based on the product code and exact revision</returns>
		public DevicePackage GetExactGenericInterfacePackage(string genericInterfaceName, long revision)
		{
			EnsureDeviceCacheIsInitialized();

			var package = !string.IsNullOrEmpty(genericInterfaceName)
						? GetGenericInterfaceAtRevision(packages, genericInterfaceName, revision)
						: throw new ArgumentNullException(nameof(genericInterfaceName));

			return package;
		}

		/// <summary>
		/// Gets the exact revision of a specific package where the generic interface
		/// name and revision match.
		/// </summary>
		/// <param name="genericInterfaceName">The name of the given generic interface.</param>
		/// <param name="revision">The latest revision of the generic interface.</param>
		/// <returns>A <see cref="DevicePackage"/> whose generic interface name matches the requested name
		/// and whose generic interface revision exactly matches the requested revision.</returns>
		public IEnumerable<DeviceResource> GetExactGenericInterfaceResources(string genericInterfaceName, long revision)
		{
			var package = GetExactGenericInterfacePackage(genericInterfaceName, revision);

			if (package != null)
			{
				return package.LoadStrategy.GetAllResources()
					.Select(resourceName => DeviceResource.ParseVersionedResource(package.LoadStrategy, resourceName))
					.Where(resource => resource != null);
			}

			return Enumerable.Empty<DeviceResource>();
		}

		/// <summary>
		/// Gets the device package with the supplied generic interface and a revision
		/// equal or greater than supplied.
		/// </summary>
		/// <param name="packages">The packages to search against</param>
		/// <param name="genericInterfaceName">The name of the given generic interface.</param>
		/// <param name="revision">The latest revision of the generic interface.</param>
		/// <returns>A <see cref="DevicePackage"/> whose generic interface name matches the requested name
		/// and whose generic interface num matches the latest even though it may be greater.</returns>
		protected static DevicePackage GetGenericInterfaceAtRevisionOrNewer(IEnumerable<DevicePackage> packages, string genericInterfaceName, long revision)
		{
			// Prefers the exact revision: once any package at that revision is seen, higher
			// revisions are no longer considered. Otherwise the lowest-numbered... no, the highest
			// revision above the requested one wins, then the highest build number, then the
			// latest build time.
			if (string.IsNullOrEmpty(genericInterfaceName))
			{
				throw new ArgumentException("Generic Interface cannot be null");
			}

			DevicePackage latestPackage = null;
			ExtendedVersion latestVersion = ExtendedVersion.Zero;
			DateTime latestBuildDateTime = DateTime.MinValue;
			bool exactRevisionfound = false;

			var allPackages = packages;

			foreach (var package in allPackages)
			{
				if (package.GenericInterface != null && genericInterfaceName.Equals(package.GenericInterface.InterfaceName))
				{
					var packageRevision = package.GenericInterface.InterfaceRevision;
					var packageVersion = package.PackageInfo.BuildNumber;
					var packageBuildDateTime = package.PackageInfo.BuildDateTime;

					// An exact match takes over even if a newer revision was chosen earlier; the
					// first exact match is taken outright and later ones are compared against it.
					if (packageRevision == revision)
					{
						if (!exactRevisionfound || packageVersion.CompareTo(latestVersion) > 0 ||
							(packageVersion.CompareTo(latestVersion) == 0 && packageBuildDateTime.CompareTo(latestBuildDateTime) > 0))
						{
							latestVersion = packageVersion;
							latestBuildDateTime = packageBuildDateTime;
							latestPackage = package;
						}

						exactRevisionfound = true;
					}

					// Only revisions strictly above the requested one qualify; lower ones are
					// never returned.
					if (!exactRevisionfound)
					{
						var latestRevision = latestPackage?.GenericInterface.InterfaceRevision;

						if (packageRevision > revision
							&& (latestPackage == null
								|| packageRevision > latestRevision.GetValueOrDefault()
								|| (packageRevision == latestRevision.GetValueOrDefault()
									&& packageVersion.CompareTo(latestVersion) > 0)
								|| (packageRevision == latestRevision.GetValueOrDefault()
									&& packageVersion.CompareTo(latestVersion) == 0
									&& packageBuildDateTime.CompareTo(latestBuildDateTime) > 0)))
						{
							latestVersion = packageVersion;
							latestBuildDateTime = packageBuildDateTime;
							latestPackage = package;
						}
					}
				}
			}

			return latestPackage;
		}

		/// <summary>
		/// Gets the device package with the supplied generic interface and a revision
		/// equal to that supplied.
		/// </summary>
		/// <param name="packages">The packages to search against</param>
		/// <param name="genericInterfaceName">The name of the given generic interface.</param>
		/// <param name="revision">The latest revision of the generic interface.</param>
		/// <returns>A <see cref="DevicePackage"/> whose generic interface name matches the requested name
		/// and whose generic interface num is equal to that requested.</returns>
		protected static DevicePackage GetGenericInterfaceAtRevision(IEnumerable<DevicePackage> packages, string genericInterfaceName, long revision)
		{
			if (string.IsNullOrEmpty(genericInterfaceName))
			{
				throw new ArgumentException("Generic Interface cannot be null");
			}

			DevicePackage latestPackage = null;
			ExtendedVersion latestVersion = ExtendedVersion.Zero;
			DateTime latestBuildDateTime = DateTime.MinValue;

			var allPackages = packages;

			foreach (var package in allPackages)
			{
				if (package.GenericInterface != null
					&& genericInterfaceName.Equals(package.GenericInterface.InterfaceName)
					&& package.GenericInterface.InterfaceRevision == revision)
				{
					var packageVersion = package.PackageInfo.BuildNumber;
					var packageBuildDateTime = package.PackageInfo.BuildDateTime;

					// Highest build number wins; the later build time breaks a tie.
					// ExtendedVersion.Zero is the starting value, so a package with build number
					// zero and the minimum build time is never picked.
					if (packageVersion.CompareTo(latestVersion) > 0 ||
						(packageVersion.CompareTo(latestVersion) == 0 && packageBuildDateTime.CompareTo(latestBuildDateTime) > 0))
					{
						latestVersion = packageVersion;
						latestBuildDateTime = packageBuildDateTime;
						latestPackage = package;
					}
				}
			}

			return latestPackage;
		}
	}
}
