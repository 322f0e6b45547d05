/*
 * Machine-tag fault contract; it imports the exceptions namespace so ClcMessage can be written
 * unqualified, but its shape matches the other faults.
 */
using System.Runtime.Serialization;
using Evvedor.Common.Exceptions;
namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class MachineTagFault : BaseFault
    {
        public MachineTagFault() { }

        public MachineTagFault(ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public ClcMessage ServiceCLCMessage { get; set; }
    }
}
