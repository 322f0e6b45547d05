/*
 * Invalid-input fault contract; either constructor works, and the message reaches the other side
 * only through the ServiceCLCMessage data member.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class InvalidInputFault : BaseFault
    {
        public InvalidInputFault() { }

        public InvalidInputFault(Evvedor.Common.Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Evvedor.Common.Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
