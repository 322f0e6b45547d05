/*
 * Stored form of a connection option: opaque bytes keyed by a Guid string, plus a current flag.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ConnectionOptionData
    {
        [DataMember]
        public byte[] ConnectionData { get; set; }

        [DataMember]
        public string Guid { get; set; }

        [DataMember]
        public bool IsCurrent { get; set; }


    }
}
