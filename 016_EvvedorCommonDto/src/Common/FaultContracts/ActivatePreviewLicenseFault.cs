/*
 * Preview-activation failure contract; the parameterless constructor leaves ServiceCLCMessage
 * null, while the other constructor stores the given ClcMessage as the serialized payload.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class ActivatePreviewLicenseFault : BaseFault
    {
        public ActivatePreviewLicenseFault() { }

        public ActivatePreviewLicenseFault(Evvedor.Common.Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Evvedor.Common.Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
