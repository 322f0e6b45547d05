using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    /// <summary>
    /// Fault returned when an activation fails, carrying the message.
    /// </summary>
    [DataContract]
    public class ActivateLicenseFault : BaseFault
    {
        public ActivateLicenseFault() { }

        public ActivateLicenseFault(Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
