/*
 * Mutable result that describes one feature's license state: expiry text, identity, status, type,
 * capacity counts, compatible pack and stackability. LicensedQuantity is nullable, unlike MaxCount
 * and ConnectedCount.
 */
namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

public class FeatureInfo
{
    public string ExpiredOn { get; set; }

    public string FeatureName { get; set; }

    public string FeatureVersion { get; set; }

    public string Status { get; set; }

    public string LicenseType { get; set; }

    public int MaxCount { get; set; }

    public int? LicensedQuantity { get; set; }

    public string CompatiblePackType { get; set; }

    public bool IsStackableLicense { get; set; }

    public int ConnectedCount { get; set; }
}
