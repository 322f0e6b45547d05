/*
 * Authorization failure contract built like the other faults: construct it empty and set
 * ServiceCLCMessage, or pass the ClcMessage straight to the constructor.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class AuthorizationFault : BaseFault
    {
        public AuthorizationFault() { }

        public AuthorizationFault(Evvedor.Common.Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Evvedor.Common.Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
