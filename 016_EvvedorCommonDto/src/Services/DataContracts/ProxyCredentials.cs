/*
 * Base for requests that carry a proxy user name and a password held as a byte array.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ProxyCredentials
    {
        [DataMember]
        public string UserName { get; set;}

        [DataMember]
        public byte[] Password { get; set; }
    }
}
