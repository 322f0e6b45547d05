/*
 * Machine-tag update: the request sends the tag with proxy credentials, and the response returns a
 * long UTC stamp.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class SetMachineTagRequest : ProxyCredentials
    {
        [DataMember]
        public string MachineTag { get; set; }
    }

    [DataContract]
    public class SetMachineTagResponse
    {
        [DataMember]
        public long UtcStamp { get; set; }
    }
}
