/*
 * License release content lookup: the request passes a revoke id, and the response returns the
 * content as one string.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{

    [DataContract]
    public class GetLicenseReleaseContentRequest
    {
        [DataMember]
        public string RevokeId{ get; set; }
    }

    [DataContract]
    public class GetLicenseReleaseContentResponse
    {
        [DataMember]
        public string LicenseReleaseContent { get; set; }
    }
}
