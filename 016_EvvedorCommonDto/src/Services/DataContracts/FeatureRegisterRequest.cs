/*
 * Registration pair: the request describes a feature, its display names and its base product on
 * top of the inherited license parameters, and the response returns the new feature's integer id.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    /// <summary>
    /// Because AdditionalLincenseParam lists this type as known, it can be sent where the base type
    /// is declared.
    /// </summary>
    [DataContract]
    public class FeatureRegisterRequest : AdditionalLincenseParam
    {
        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public string FeatureDescription { get; set; }

        [DataMember]
        public string GraceLicense { get; set; }

        [DataMember]
        public bool IsInstaller { get; set; }

         [DataMember]
        public string ProductDisplayName { get; set; }

        [DataMember]
        public string BaseProductName { get; set; }

        [DataMember]
        public string BaseProductVersion { get; set; }

        [DataMember]
        public string BaseProductDisplayName { get; set; }
    }

    [DataContract]
    public class FeatureRegisterResponse
    {
        [DataMember]
        public int NewlyAddedFeatureId { get; set; }
    }
}
