/*
 * License-read fault contract holding one ClcMessage, passed in at construction or assigned later
 * through the serialized property.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class LicenseReadFault : BaseFault
    {
        public LicenseReadFault() { }

        public LicenseReadFault(Evvedor.Common.Exceptions.ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public Evvedor.Common.Exceptions.ClcMessage ServiceCLCMessage { get; set; }
    }
}
