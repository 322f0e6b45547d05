using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    /// <summary>
    /// Fault returned when the connection to the API fails.
    /// </summary>
    [DataContract]
    public class ApiConnectionFault : BaseFault
    {
        public ApiConnectionFault() { }

        public ApiConnectionFault(Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
