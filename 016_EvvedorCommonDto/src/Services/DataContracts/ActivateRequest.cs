/*
 * Holds two requests: StartGraceRequest identifies a feature and its base product without
 * credentials, while ActivateRequest inherits ProxyCredentials and adds a feature name, version
 * and product key.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class StartGraceRequest 
    {
        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public string BaseProductName { get; set; }
    }

    [DataContract]
    public class ActivateRequest : ProxyCredentials
    {
        [DataMember]
        public string FeatureName { get; set; }

        [DataMember]
        public string FeatureVersion { get; set; }

        [DataMember]
        public string ProductKey { get; set; }
    }


}
