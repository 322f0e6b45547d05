using System.Collections.Generic;
using System.Linq;
using SolreTra.Garvevex.DataAccess.Package;
using SolreTra.Garvevex.DataAccess.Resource;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;

namespace SolreTra.Garvevex.DataAccess.DeviceData
{
	/// <summary>
	/// A object containing information about a firmware or package file on disk.
	/// </summary>
	public class DevicePackage
	{
		/// <summary>
		/// Creates a new instance of DevicePackage
		/// </summary>
		/// <param name="packageInfo">Package Information obtained from the meta.xml file (package Release)</param>
		/// <param name="deviceData">Device specific information obtained from the main .xml file</param>
		/// <param name="genericInterface">Generic Interface information if supported by the devices</param>
		/// <param name="licenses">Licenses supported by the devices</param>
		/// <param name="loadStrategy">
		///     Strategy which instructs how to retrieve the device resources, could be a .zip
		///     directory or a normal Directory location.
		/// </param>
		public DevicePackage(PackageInfo packageInfo, DeviceData deviceData, GenericInterface genericInterface, Licenses licenses, IResourceLoadStrategy loadStrategy)
		{
			// Any argument may be null; the cache passes null device data or a null generic
			// interface when the package lacks them.
			PackageInfo = packageInfo;
			DeviceData = deviceData;
			GenericInterface = genericInterface;
			Licenses = licenses;
			LoadStrategy = loadStrategy;
		}

		/// <summary>
		/// Gets the package info.
		/// </summary>
		/// <value>
		/// The package info.
		/// </value>
		public PackageInfo PackageInfo { get; }

		/// <summary>
		/// Gets the device data.
		/// </summary>
		/// <value>
		/// The device data.
		/// </value>
		public DeviceData DeviceData { get; }

		/// <summary>
		/// Null when the package has no device-info.xml.
		/// </summary>
		public GenericInterface GenericInterface { get; }

		/// <summary>
		/// Never null for packages the cache builds, since a package without a readable
		/// licenses.xml is rejected.
		/// </summary>
		public Licenses Licenses { get; set; }

		/// <summary>
		/// Gets the load strategy.
		/// </summary>
		/// <value>
		/// The load strategy.
		/// </value>
		public IResourceLoadStrategy LoadStrategy { get; }

		/// <summary>
		/// Gets or sets the resource path.
		/// </summary>
		public string ResourcePath { get; internal set; }

		/// <summary>
		/// Gets the resources contained within this device package.
		/// </summary>
		/// <returns></returns>
		public IEnumerable<DeviceResource> GetResources()
		{
			// only get device resources from archive
			return LoadStrategy.GetAllResources()
				.Select(resourceName => DeviceResource.ParseVersionedResource(LoadStrategy, resourceName))
				.Where(resource => resource != null);
		}
	}
}
