/*
 * Feature status record built on AdditionalLincenseParam, whose count, quantity and stacking
 * members the derived license types inherit and serialize alongside their own.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class FeatureInfo : AdditionalLincenseParam
    {
        [DataMember]
        public string ExpiredOn { get; set; }

        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public string Status { get; set; }

        [DataMember]
        public string LicenseType { get; set; }
    }

    /// <summary>
    /// KnownType lets the serializer accept these subclasses wherever AdditionalLincenseParam is
    /// the declared type; any other subclass sent that way needs its own entry here.
    /// </summary>
    [KnownType(typeof(FeatureRegisterRequest))]
    [KnownType(typeof(LicenseListItem))]
    [KnownType(typeof(ActiveLicenseDetails))]
    [DataContract]
    public class AdditionalLincenseParam
    {
        [DataMember(IsRequired = false)]
        public int MaxCount { get; set; }
        
        /// <summary>
        /// Nullable, unlike MaxCount and ConnectedCount, which are zero when the value is absent.
        /// </summary>
        [DataMember(IsRequired = false)]
        public int? LicensedQuantity { get; set; }

        [DataMember(IsRequired = false)]
        public string CompatiblePackType { get; set; }

        [DataMember(IsRequired = false)]
        public bool IsStackableLicense { get; set; }

        [DataMember(IsRequired = false)]
        public int ConnectedCount { get; set; }
    }
}
