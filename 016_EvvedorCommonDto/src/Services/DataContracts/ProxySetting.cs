/*
 * Proxy setting request and response with identical shapes: a manual flag, a host URL and a port;
 * the port is a string, so nothing here checks it as a number.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Services.DataContracts
{
    [DataContract]
    public class ProxySettingRequest
    {
        [DataMember]      
        public bool IsManual { get; set; }

        [DataMember]        
        public string ProxyHostUrl { get; set; }

        [DataMember]        
        public string ProxyPortNo { get; set; }
    }

    [DataContract]
    public class ProxySettingResponse
    {
        [DataMember]
        public bool IsManual { get; set; }

        [DataMember]
        public string ProxyHostUrl { get; set; }

        [DataMember]
        public string ProxyPortNo { get; set; }
    }
}
