using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Classes;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	/// <summary>
	/// Provides access to data on control devices.
	/// </summary>
	public interface IControlDataCache
	{
		/// <summary>
		/// Gets a device image for a given device.
		/// </summary>
		/// <param name="modelName">The model identifier for the image.</param>
		/// <returns>The latest compatible device image.</returns>
		DeviceImageFeature GetLatestDeviceImage(string modelName);

		/// <summary>
		/// Gets a device image for a specific version of a given device.
		/// </summary>
		/// <param name="identifier">The device identifier.</param>
		/// <returns>The latest compatible device image.</returns>
		DeviceImageFeature GetLatestDeviceImageAtVersion(DeviceIdentifier identifier);

		/// <summary>
		/// Gets device information by model, without reference to the version.
		/// </summary>
		/// <param name="modelName">The model name of the device.</param>
		/// <returns>The device information.</returns>
		DeviceInfoFeature GetLatestDeviceInfoWithoutVersion(string modelName);

		/// <summary>
		/// Gets device information, including its version.
		/// </summary>
		/// <param name="identifier">The identifier of the device.</param>
		/// <returns>The device information.</returns>
		DeviceInfoFeature GetLatestDeviceInfoAtVersion(DeviceIdentifier identifier);

		/// <summary>
		/// Gets a device image for a given radio.
		/// </summary>
		/// <param name="identifier">The identifier of the radio.</param>
		/// <returns>The latest compatible device image.</returns>
		DeviceImageFeature GetLatestRadioImage(RadioIdentifier identifier);

		/// <summary>
		/// Gets device images built for the given interface, e.g. for an HPO's firmware
		/// </summary>
		/// <param name="identifier">The interface to lookup for</param>
		/// <returns>the list of device images</returns>
		IEnumerable<DeviceImageFeature> GetInterfaceRelatedImages(InterfaceIdentifier identifier);

		/// <summary>
		/// Gets the display language information.
		/// </summary>
		/// <param name="language">The language ID code.</param>
		string GetDisplayLanguageData(int language);

		/// <summary>
		/// Gets the classes file for a device.
		/// </summary>
		/// <param name="deviceFamily">The device family number.</param>
		/// <param name="deviceVersion">The device version number.</param>
		/// <returns>The class data for the device.</returns>
		Classes.Classes GetClassData(uint deviceFamily, uint deviceVersion);
	}
}
