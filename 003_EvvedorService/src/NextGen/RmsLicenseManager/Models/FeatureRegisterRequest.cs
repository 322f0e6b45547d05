/*
 * Request to register one feature on a device. It carries the feature's identity and description,
 * grace and installer flags, display names, the base product it belongs to, and the capacity and
 * pack values. The constructor sets every value. Feature name and version, and base product name
 * and version, are marked for data-annotation validation as required.
 */
using System.ComponentModel.DataAnnotations;

namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

public class FeatureRegisterRequest
{
    public FeatureRegisterRequest(
        string deviceId,
        string featureName,
        string featureVersion,
        string featureDescription,
        string graceLicense,
        bool isInstaller,
        string productDisplayName,
        string baseProductName,
        string baseProductVersion,
        string baseProductDisplayName,
        int maxCount,
        int? licensedQuantity,
        string compatiblePackType)
    {
        DeviceId = deviceId;
        FeatureName = featureName;
        FeatureVersion = featureVersion;
        FeatureDescription = featureDescription;
        GraceLicense = graceLicense;
        IsInstaller = isInstaller;
        ProductDisplayName = productDisplayName;
        BaseProductName = baseProductName;
        BaseProductVersion = baseProductVersion;
        BaseProductDisplayName = baseProductDisplayName;
        MaxCount = maxCount;
        LicensedQuantity = licensedQuantity;
        CompatiblePackType = compatiblePackType;
    }

    public string DeviceId { get; }

    [Required]
    public string FeatureName { get; }

    [Required]
    public string FeatureVersion { get; }

    public string FeatureDescription { get; }

    public string GraceLicense { get; }

    public bool IsInstaller { get; }

    public string ProductDisplayName { get; }

    /// <summary>
    /// BaseProductName and BaseProductDisplayName have public setters, unlike the rest, so they can
    /// change after construction.
    /// </summary>
    [Required]
    public string BaseProductName { get; set; }

    [Required]
    public string BaseProductVersion { get; }

    public string BaseProductDisplayName { get; set; }

    public int MaxCount { get; }

    /// <summary>
    /// Nullable, so an absent quantity stays distinct from 0.
    /// </summary>
    public int? LicensedQuantity { get; }

    public string CompatiblePackType { get; }
}
