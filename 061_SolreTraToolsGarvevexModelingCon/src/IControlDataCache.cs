using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Packaging;
using Microsoft.Extensions.Logging;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
  /// <summary>
  /// Interface to locate and Garvevex device model XML files according to device features
  /// </summary>
  public interface IControlDataCache
  {
    /// <summary>
    /// Find the latest device information feature based on the model name, regardless of version
    /// </summary>
    /// <param name="modelName">Model name to find</param>
    /// <returns>Latest device information, or null if none could be found</returns>
    DeviceInfoFeature GetLatestDeviceInfoWithoutVersion(string modelName);

    /// <summary>
    /// Find the latest device information feature based on the current device version
    /// </summary>
    /// <param name="identifier">Model name and device version to find</param>
    /// <returns>Latest device information, or null if none could be found</returns>
    DeviceInfoFeature GetLatestDeviceInfoAtVersion(DeviceIdentifier identifier);

    /// <summary>
    /// Find the latest device image feature for this device version
    /// </summary>
    /// <param name="identifier">Model name (part number) and device version to find</param>
    /// <returns>Device image feature, or null if not found</returns>
    DeviceImageFeature GetLatestDeviceImageAtVersion(DeviceIdentifier identifier);

    /// <summary>
    /// Find the latest device image feature for this device, regardless of version
    /// </summary>
    /// <param name="modelName">Model name (part number) to find</param>
    /// <returns>Device image feature, or null if not found</returns>
    DeviceImageFeature GetLatestDeviceImage(string modelName);

    /// <summary>
    /// Find the latest device radio image feature for this radio identifier
    /// </summary>
    /// <param name="identifier">Radio identifier packed</param>
    /// <returns>Device image feature, or null if not found</returns>
    DeviceImageFeature GetLatestRadioImage(RadioIdentifier identifier);

    /// <summary>
    /// Find the latest versions of interface related images for a specific device interface.
    /// If multiple images are packed, more than one will be returned.
    /// </summary>
    /// <param name="identifier">Interface identification</param>
    /// <returns>Empty list if nothing found, otherwise as many images as we have in our lifetime</returns>
    IEnumerable<DeviceImageFeature> GetInterfaceRelatedImages(InterfaceIdentifier identifier);

    /// <summary>
    /// Return the display language data associated with a specific language
    /// </summary>
    /// <param name="language">Language number to fetch data for</param>
    /// <returns>Empty string if language not supported, otherwise the data.  Can also return the 
    /// system string for LNG() functions by the FEC for its main display.</returns>
    string GetDisplayLanguageData(int language);

    /// <summary>
    /// Retrieve a class structure.  May return null if there was no structure installed
    /// </summary>
    /// <param name="deviceFamily">Device family to search for</param>
    /// <param name="deviceVersion">Version to search for</param>
    /// <returns>Data, or null on error</returns>
    Classes.Classes GetClassData(uint deviceFamily, uint deviceVersion);
  }
}
