/*
 * Defines data-contract fault bodies that each carry one ClcMessage as a serialized data member,
 * so a service operation can send typed error detail to its client. The ClcMessage constructors
 * fill that member, while the parameterless ones leave it null until it is set.
 * UnexpectedTechnicalExceptionFault differs by taking a plain string and building the ClcMessage
 * itself.
 */
using System.Runtime.Serialization;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public class LicenseValidationFault : BaseFault
    {
        public LicenseValidationFault()
        {
        }

        public LicenseValidationFault(ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        /// <summary>
        /// The property name becomes the data member name on the wire, so renaming it changes the
        /// serialized contract.
        /// </summary>
        [DataMember]
        public ClcMessage ServiceCLCMessage { get; set; }
    }

    [DataContract]
    public class LicenseRevocationFault : BaseFault
    {
        public LicenseRevocationFault()
        {
        }

        public LicenseRevocationFault(ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public ClcMessage ServiceCLCMessage { get; set; }
    }

    [DataContract]
    public class RegisterFeatureFault : BaseFault
    {
        public RegisterFeatureFault()
        {
        }

        public RegisterFeatureFault(ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public ClcMessage ServiceCLCMessage { get; set; }
    }

    [DataContract]
    public class SystemIdReadFault : BaseFault
    {
        public SystemIdReadFault()
        {
        }

        public SystemIdReadFault(ClcMessage message)
        {
            ServiceCLCMessage = message;
        }

        [DataMember]
        public ClcMessage ServiceCLCMessage { get; set; }
    }

    [DataContract]
    public class UnexpectedTechnicalExceptionFault : BaseFault
    {
        public UnexpectedTechnicalExceptionFault()
        {
        }

        public UnexpectedTechnicalExceptionFault(string message)
        {
            // Every message built here gets the same code, 206; only the text varies from call to
            // call.
            ServiceCLCMessage = new ClcMessage(206, message);
        }

        [DataMember]
        public ClcMessage ServiceCLCMessage { get; set; }
    }

}
