/*
 * Data contract for an activation failure: it derives from BaseFault and carries a single
 * ClcMessage, set either through the constructor or through the property.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class ActivateLicenseFault : BaseFault
    {
        public ActivateLicenseFault() { }

        public ActivateLicenseFault(Evvedor.Common.Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Evvedor.Common.Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
