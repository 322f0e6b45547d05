/*
 * Machine-tag request that carries proxy credentials and a flag for handling online connection
 * exceptions.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class GetMachineTagRequest : ProxyCredentials
    {
        [DataMember]
        public bool HandleOnlineConnectionException { get; set; }
    }
}
