using System;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	/// <summary>
	/// Describes types of Garvevex controllers.
	/// </summary>
	public enum DeviceType
	{
		/// <summary>
		/// An unknown device type.
		/// </summary>
		Unknown = -1,

		/// <summary>
		/// Field Equipment Controller (FEC).
		/// </summary>
		Fec = 0,

		/// <summary>
		/// Input/Output Module (IOM).
		/// </summary>
		Iom = 1,

		/// <summary>
		/// Network Sensor or Network Actuator.
		/// </summary>
		NetSensorActuator = 2,

		/// <summary>
		/// Local Display.
		/// </summary>
		LocalDisplay = 3,

		/// <summary>
		/// Romutec IOM / Generation 5 IOM.
		/// </summary>
		RomutecIom = 4,

		/// <summary>
		/// Smart Equipment.
		/// </summary>
		SmartEquipment = 5,

		/// <summary>
		/// ZigBee Field Router.
		/// </summary>
		ZigBeeFieldRouter = 6,

		/// <summary>
		/// SA Bus Device Integration.
		/// </summary>
		SABusDeviceIntegration = 7,

		/// <summary>
		/// IP device.
		/// </summary>
		IPDevice = 8
	}

	/// <summary>
	/// Type extensions for DeviceType.
	/// </summary>
	internal static class DeviceTypeExtensions
	{
		/// <summary>
		/// Gets the device type corresponding for a feature.
		/// </summary>
		/// <param name="name">The feature identifier record name.</param>
		/// <returns>The device type associated with the name.</returns>
		public static DeviceType FromIdentifierName(string name)
		{
			// Matching is exact and case-sensitive; any other name, including null, gives Unknown.
			switch (name)
			{
				case "FEC": return DeviceType.Fec;
				case "IOM": return DeviceType.Iom;
				case "Network Sensor/Actuator": return DeviceType.NetSensorActuator;
				case "Local Display": return DeviceType.LocalDisplay;
				case "Romutec IOM": return DeviceType.RomutecIom;
				case "Smart Equipment": return DeviceType.SmartEquipment;
				case "ZigBee Field Router": return DeviceType.ZigBeeFieldRouter;
				case "SA Bus Device Integration": return DeviceType.SABusDeviceIntegration;
				default: return DeviceType.Unknown;
			}
		}
	}

	/// <summary>
	/// Describes the strategy used to send an image file to an ACS.
	/// </summary>
	public enum FilePushStrategy
	{
		/// <summary>
		/// No known push strategy is defined.
		/// </summary>
		None = 0,

		/// <summary>
		/// Always push the most recent version of this file to the device.
		/// </summary>
		LatestImage = 1,

		/// <summary>
		/// Always push the most recent version of this file to an ACS controller.
		/// </summary>
		LatestImageForAcs = 2,

		/// <summary>
		/// Always push the most recent version of this file to a radio device.
		/// </summary>
		LatestImageForRadio = 3,

		/// <summary>
		/// Send the file using the CAF File Transfer Archive semantics.
		/// </summary>
		CafToArchive = 4,

		/// <summary>
		/// Send the file using the CAF File Transfer SA Bus Provisioning semantics.
		/// </summary>
		CafSABusProvisioning = 5,
	}

	/// <summary>
	/// Type extensions for FilePushStrategy.
	/// </summary>
	internal static class FilePushStrategyExtensions
	{
		/// <summary>
		/// Converts a feature info element into a strategy value.
		/// </summary>
		/// <param name="name">The feature info element text.</param>
		/// <returns>The push strategy.</returns>
		public static FilePushStrategy FromXmlName(string name)
		{
			// Null or unrecognised names, including a missing attribute, map to None rather than
			// failing.
			switch (name)
			{
				case "latest-image":
					return FilePushStrategy.LatestImage;
				case "latest-image-for-acs":
					return FilePushStrategy.LatestImageForAcs;
				case "latest-image-for-radio":
					return FilePushStrategy.LatestImageForRadio;
				case "caf-to-archive":
					return FilePushStrategy.CafToArchive;
				case "caf-sa-bus-provisioning":
					return FilePushStrategy.CafSABusProvisioning;
				default:
					return FilePushStrategy.None;
			}
		}
	}

	/// <summary>
	/// Describes whether a file can be compressed before download.
	/// </summary>
	public enum FileCompression
	{
		/// <summary>
		/// The device is not compatible with compressed file pushes.
		/// </summary>
		None = 0,

		/// <summary>
		/// The device may accept gzip compressed files.
		/// </summary>
		GZip = 1
	}

	/// <summary>
	/// Type extensions for FileCompression.
	/// </summary>
	internal static class FileCompressionExtensions
	{
		/// <summary>
		/// Converts a feature info element into a compression value.
		/// </summary>
		/// <param name="name">The feature info element text.</param>
		/// <returns>The file compression.</returns>
		public static FileCompression FromXmlName(string name)
		{
			// Only the exact lowercase "gzip" enables compression; null or anything else gives
			// None.
			switch (name)
			{
				case "gzip":
					return FileCompression.GZip;
				default:
					return FileCompression.None;
			}
		}
	}

	/// <summary>
	/// Filter level for files that can be pulled from device.
	/// </summary>
	public enum PullFilterLevel
	{
		/// <summary>
		/// These numbers are what the filterLevel attribute holds, so changing them changes how
		/// existing XML is read.
		/// </summary>
		Default = 0,
		Supplemental = 1,
		Diagnostic = 2
	}
}
