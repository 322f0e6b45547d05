using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    /// <summary>
    /// Fault returned when the caller is not allowed to do the operation.
    /// </summary>
    [DataContract]
    public class AuthorizationFault : BaseFault
    {
        public AuthorizationFault() { }

        public AuthorizationFault(Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
