/*
 * Request for an offline activation: it names the feature and its base product, each by name and
 * version, and carries the activation content as a string.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ActivateOfflineRequest
    {
        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public string ActivationContent { get; set; }

        [DataMember]
        public string BaseProductName { get; set; }

        [DataMember]
        public string BaseProductVersion { get; set; }
    }
}
