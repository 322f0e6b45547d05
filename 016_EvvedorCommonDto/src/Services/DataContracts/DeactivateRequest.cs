/*
 * Online deactivation request: an activation id plus inherited proxy credentials.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class DeactivateRequest : ProxyCredentials
    {
        [DataMember]
        public string ActivationId { get; set; }
    }
}
