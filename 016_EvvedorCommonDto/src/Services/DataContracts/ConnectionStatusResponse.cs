/*
 * Holds an abstract response base with one string parameter, and a connection status response, not
 * derived from that base, whose status is a bare int.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{

    [DataContract]
    public abstract class CLCBaseResponse
    {
        [DataMember]
        public string ResponseParameter { get; set; }
    }


    [DataContract]
    public class ConnectionStatusResponse
    {
        [DataMember]
        public int ConnectionStatus { get; set; }
    }
}
