/*
 * Connection failure contract deriving from BaseFault; its one DataMember, ServiceCLCMessage, is
 * its only state and is serialized with the fault.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class ApiConnectionFault : BaseFault
    {
        public ApiConnectionFault() { }

        public ApiConnectionFault(Evvedor.Common.Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Evvedor.Common.Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
