/*
 * Offline deactivation pair: the request identifies the base product, the feature and the
 * activation id and carries the deactivation content, and the response returns a file path.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class DeactivateOfflineRequest
    {
        [DataMember]
        public string BaseProductName { get; set; }

        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public string ActivationId { get; set; }

        [DataMember]
        public string DeactivationContent { get; set; }
    }

    [DataContract]
    public class DeactivateOfflineResponse
    {
        [DataMember]
        public string FilePath { get; set; }
    }
}
