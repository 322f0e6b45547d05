using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    /// <summary>
    /// Fault returned when license data cannot be read.
    /// </summary>
    [DataContract]
    public class LicenseReadFault : BaseFault
    {
        public LicenseReadFault() { }

        public LicenseReadFault(Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
