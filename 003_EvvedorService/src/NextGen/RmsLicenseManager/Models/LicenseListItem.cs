/*
 * Data-contract row that describes one licensed feature in a license list. It holds the base
 * product, product and feature identity, expiry text, grace status, license type and status, and
 * whether the license is referred from another base product.
 */
using System.Runtime.Serialization;

namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

[DataContract]
public class LicenseListItem
{
    [DataMember]
    public string BaseProductName { get; set; }

    [DataMember]
    public string BaseProductVersion { get; set; }

    [DataMember]
    public string BaseProductDisplayName { get; set; }

    [DataMember]
    public string ActivationId { get; set; }

    [DataMember]
    public string Expires { get; set; }

    [DataMember]
    public int GraceStatus { get; set; }

    [DataMember]
    public string LicenseType { get; set; }

    [DataMember]
    public string ProductName { get; set; }

    [DataMember]
    public string ProductVersion { get; set; }

    [DataMember]
    public string FeatureName { get; set; }

    [DataMember]
    public string FeatureVersion { get; set; }

    [DataMember]
    public string FeatureDescription { get; set; }

    [DataMember]
    public string Status { get; set; }

    [DataMember]
    public bool ReferredLicense { get; set; }

    [DataMember]
    public string ReferredBaseProduct { get; set; }

    /// <summary>
    /// This member and the ones below are marked IsRequired = false. Deserialisation therefore
    /// accepts data without them and leaves their defaults: 0, null or false.
    /// </summary>
    [DataMember(IsRequired = false)]
    public int MaxCount { get; set; }

    [DataMember(IsRequired = false)]
    public int? LicensedQuantity { get; set; }

    [DataMember(IsRequired = false)]
    public string CompatiblePackType { get; set; }

    [DataMember(IsRequired = false)]
    public bool IsStackableLicense { get; set; }

    [DataMember(IsRequired = false)]
    public int ConnectedCount { get; set; }
}
