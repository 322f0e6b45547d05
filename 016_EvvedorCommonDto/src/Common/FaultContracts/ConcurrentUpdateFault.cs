/*
 * Fault contract that carries one ClcMessage; with the empty constructor, that message stays null
 * until the property is assigned.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class ConcurrentUpdateFault : BaseFault
    {
        public ConcurrentUpdateFault() { }

        public ConcurrentUpdateFault(Evvedor.Common.Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Evvedor.Common.Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
