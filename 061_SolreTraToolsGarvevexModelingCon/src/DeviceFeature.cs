using System;
using System.IO;
using System.Linq;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Licensing;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	/// <summary>
	/// Represents a package feature that describes a device type.
	/// </summary>
	public class DeviceFeature
	{
		/// <summary>
		/// A logger instance.
		/// </summary>
		protected ILogger Log;

		/// <summary>
		/// The source feature.
		/// </summary>
		/// <value>The feature that describes the device support.</value>
		public Feature Source { get; }

		/// <summary>
		/// The name of the feature within the package store.
		/// </summary>
		public string PackageID { get; }

		/// <summary>
		/// The model name for the feature.
		/// </summary>
		public string ModelName { get; }

		/// <summary>
		/// Gets the device's version identifier.
		/// </summary>
		public uint? DeviceVersion { get; }

		/// <summary>
		/// Gets the device's family identifier number.
		/// </summary>
		public uint? DeviceFamily { get; }

		/// <summary>
		/// Gets the radio identifier for the device, if present.
		/// </summary>
		public RadioIdentifier Radio { get; }

		/// <summary>
		/// Gets the interface identifier for the device, if present.
		/// </summary>
		public InterfaceIdentifier Interface { get; }

		/// <summary>
		/// The type of device described by this feature.
		/// </summary>
		/// <value>The device type, or <c>DeviceType.Unknown</c> if no supported type was identified.</value>
		public DeviceType DeviceType { get; } = DeviceType.Unknown;

		/// <summary>
		/// Creates a new <see cref="DeviceFeature" /> instance.
		/// </summary>
		/// <param name="feature">The feature that defines the relevant device type.</param>
		internal DeviceFeature(Feature feature, ILogger log)
		{
			// The base constructor always runs first, so derived constructors can read DeviceType
			// and Source, and log through Log, once it returns.
			Source = feature;
			Log = log;
			try
			{
				// Each key is read with its second argument set to true and the first value taken;
				// an absent key leaves the property null rather than failing.
				string familyStr = feature.PackageIdentifier["device-family", true]?.FirstOrDefault();
				// A family or version that is present but not an unsigned integer throws here and
				// is rewrapped below as InvalidDataException.
				if (familyStr != null) { DeviceFamily = UInt32.Parse(familyStr); }
				string versionStr = feature.PackageIdentifier["device-version", true]?.FirstOrDefault();
				if (versionStr != null) { DeviceVersion = UInt32.Parse(versionStr); }

				string radioType = feature.PackageIdentifier["radio-type", true]?.FirstOrDefault();
				string radioVersion = feature.PackageIdentifier["coprocessor-version-suffix", true]?.FirstOrDefault();
				// Both radio keys must be present; either one alone leaves Radio null and the type
				// unchanged.
				if (radioType != null && radioVersion != null)
				{
					// An unrecognised radio-type name throws ArgumentException, which fails the
					// whole feature.
					var type = RadioTypeExtensions.FromIdentifierName(radioType);
					Radio = new RadioIdentifier(type, UInt32.Parse(radioVersion));
					DeviceType = DeviceType.ZigBeeFieldRouter;
				}
				
				string interfaceName = feature.PackageIdentifier["interface-name", true]?.FirstOrDefault();
				string interfaceRev = feature.PackageIdentifier["interface-revision", true]?.FirstOrDefault();
				// Checked after the radio block, so a feature carrying both radio and interface
				// keys ends up as SABusDeviceIntegration.
				if (interfaceName != null && interfaceRev != null)
				{
					Interface = new InterfaceIdentifier(interfaceName, UInt32.Parse(interfaceRev));
					DeviceType = DeviceType.SABusDeviceIntegration;
				}
				
				// The device-type key is only a fallback; radio or interface keys take precedence
				// over it.
				if (DeviceType == DeviceType.Unknown)
				{
					string deviceType = feature.PackageIdentifier["device-type", true]?.FirstOrDefault();
					if (deviceType != null)
					{
						DeviceType = DeviceTypeExtensions.FromIdentifierName(deviceType);
					}
				}

				// The model is read only when its key is unique; otherwise ModelName stays null.
				if (feature.PackageIdentifier.HasUniqueKey("model"))
				{
					ModelName = feature.PackageIdentifier["model", true].FirstOrDefault();
				}

				// When the package has a reader path, its file name wins over the identifier's
				// name value.
				if (feature.Package.Reader.Path != null)
				{
					PackageID = Path.GetFileName(feature.Package.Reader.Path);
				}
				else
				{
					// First() throws when no name value exists, so the ToString fallback covers
					// only a null first value.
					PackageID = feature.PackageIdentifier["name"].First() ?? feature.ToString();
				}
			}
			catch (Exception ex)
			{
				// Every parse or lookup failure above surfaces as one exception type, with the
				// cause kept as the inner exception.
				throw new InvalidDataException("Invalid device feature identifier", ex);
			}
		}

		/// <summary>
		/// Checks whether the device image feature matches the parameters
		/// for application to a device under a given license.
		/// </summary>
		/// <param name="capabilityName">The capability to query for.</param>
		/// <param name="licenseSource">The license source describing the device's license bitfield.</param>
		/// <returns>A <see cref="LicenseRequirementMatch" /> instance describing the result.</returns>
		public LicenseRequirementMatch CheckCapability(string capabilityName, ILicenseSource licenseSource)
		{
			if (capabilityName == null) { throw new ArgumentNullException(nameof(capabilityName)); }
			if (licenseSource == null) { throw new ArgumentNullException(nameof(licenseSource)); }

			// The check stops at the first failed query; the result is logged before it is
			// returned.
			var retval = Source.Package.Capabilities.CheckCapability(capabilityName, licenseSource, shortCircuit: true);
			Log.LogInformation("License check for {PackageID} {capability}: {result} {subResults}", PackageID, capabilityName, retval.Result, String.Join("; ", retval.QueryResults.Select(x => x.ToString())));
			return retval;
		}

		/// <summary>
		/// Gets the <see cref="PackageID" />.
		/// </summary>
		/// <returns>The package ID.</returns>
		public override string ToString()
		{
			return PackageID;
		}
	}
}
