/*
 * Immutable request to unregister one feature version from a base product version on a device. The
 * feature and base product names and versions are marked required for data-annotation validation.
 * The device id carries no such mark. The constructor sets every value.
 */
using System.ComponentModel.DataAnnotations;

namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

public class FeatureUnregisterRequest
{
    public FeatureUnregisterRequest(
        string deviceId,
        string featureName,
        string featureVersion,
        string baseProductName,
        string baseProductVersion)
    {
        DeviceId = deviceId;
        FeatureName = featureName;
        FeatureVersion = featureVersion;
        BaseProductName = baseProductName;
        BaseProductVersion = baseProductVersion;
    }

    public string DeviceId { get; }

    [Required]
    public string FeatureName { get; }

    [Required]
    public string FeatureVersion { get; }

    [Required]
    public string BaseProductName { get; }

    [Required]
    public string BaseProductVersion { get; }
}
