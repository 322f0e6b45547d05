/*
 * Request and response for preview activation; the request inherits UserName and Password from
 * ProxyCredentials and adds a product key plus the base product's name and version.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ActivatePreviewRequest : ProxyCredentials
    {[DataMember]
        public string ProductKey { get; set; }

        [DataMember]
        public string BaseProductName { get; set; }

        [DataMember]
        public string BaseProductVersion { get; set; }
    }
    
    [DataContract]
    public class ActivatePreviewResponse
    {
        [DataMember]
        public string ProductKey { get; set; }

        /// <summary>
        /// New objects start with an empty list, but deserialization skips field initializers, so
        /// Features is null when an incoming message omits it.
        /// </summary>
        [DataMember]
        public System.Collections.Generic.List<Feature> Features = new System.Collections.Generic.List<Feature>();

        [DataMember]
        public string LicenseType { get; set; }

        [DataMember]
        public int ResponseCode { get; set; }

        [DataMember]
        public string ErrorMessage { get; set; }
    }
}
