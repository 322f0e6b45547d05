/*
 * License detail contracts. ActiveLicenseDetails holds one activation's dates, identifiers and
 * features on top of the shared license parameters, and the deactivated, expired and grace records
 * extend it. LicenseDetails groups a product's features with its active, expired and deactivated
 * license lists. GetMachineTagResponse is also declared here.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ActiveLicenseDetails : AdditionalLincenseParam
    {
        [DataMember]
        public string ActivatedOn { get; set;}

        [DataMember]
        public string ActivationId{ get; set;}

        [DataMember]
        public string ActivationMethod { get; set;}

        [DataMember]
        public string AomsOrderNumber { get; set;}

        [DataMember]
        public string ExpiredOn { get; set;}

        [DataMember]
        public string LicenseType { get; set;}

        [DataMember]
        public string ProductKey { get; set;}

        [DataMember]
        public string RequestorId { get; set;}

        [DataMember]
        public string SKU { get; set;}

        /// <summary>
        /// Lists the features as FeatureDetails, whose LicensedQuantity may be null.
        /// </summary>
        [DataMember]
        public List<FeatureDetails> lstFeatures { get; set; }

        [DataMember]
        public string SwmEnvironmentId { get; set;}

        
    }

    /// <summary>
    /// Keeps every active-license member and adds when and how the license was deactivated, along
    /// with its revocation id.
    /// </summary>
    [DataContract]
    public class DeactivatedLicenseDetails : ActiveLicenseDetails
    {
        [DataMember]
        public string DeactivatedOn { get; set;}

        [DataMember]
        public string DeactivateMethod { get; set;}

        [DataMember]
        public string RevocationId { get; set;}
    }

    /// <summary>
    /// Adds no members; as a separate type, it lets expired entries be told apart from active ones
    /// by their type.
    /// </summary>
    [DataContract]
    public class ExpiredLicenseDetails : ActiveLicenseDetails
    {
    }

    [DataContract]
    public class GetMachineTagResponse
    {
        [DataMember]
        public string MachineTag { get; set; }

        [DataMember]
        public string SystemId  { get; set; }

        /// <summary>
        /// UtcStamp is a long, the same type as the stamp that SetMachineTagResponse returns.
        /// </summary>
        [DataMember]
        public long UtcStamp { get; set; }

        [DataMember]
        public bool IsOnline { get; set; }
    }

    /// <summary>
    /// Repeats the feature name and version at the top level, because the base record names no
    /// single feature directly.
    /// </summary>
    [DataContract]
    public class GraceLicenseDetails : ActiveLicenseDetails
    {
        [DataMember]
        public string FeatureName { get; set;}

        [DataMember]
        public string FeatureVersion { get; set;}
    }

    [DataContract]
    public class LicenseDetails
    {
        [DataMember]
        public string BaseProductName { get; set; }

        [DataMember]
        public string BaseProductVersion { get; set; }

        [DataMember]
        public string BaseProductDisplayName { get; set; }

        [DataMember]
        public string ProductSku { get; set; }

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

        /// <summary>
        /// InstalledOn and UninstalledOn have no DataMember, so this opt-in contract does not
        /// serialize them, and they arrive unset on the other side.
        /// </summary>
        public string InstalledOn { get; set; }

        public string UninstalledOn { get; set; }

        [DataMember]
        public IEnumerable<FeatureDetails> FeatureDetails { get; set; }

        /// <summary>
        /// The three lists sort a product's licenses by state, each typed to its own record class.
        /// </summary>
        [DataMember]
        public IEnumerable<ActiveLicenseDetails> ActiveLicenses { get; set; }

        [DataMember]
        public IEnumerable<ExpiredLicenseDetails> ExpiredLicenses { get; set; }

        [DataMember]
        public IEnumerable<DeactivatedLicenseDetails> DeactivatedLicenses { get; set; }


        
    }
}
