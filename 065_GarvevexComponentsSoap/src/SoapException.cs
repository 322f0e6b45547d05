/*
 * Exception that can carry a SoapFault; only the SoapFault constructor fills it, so other
 * constructors leave it null unless it is set afterwards.
 */
using Garvevex.Components.Soap.Containers.Faults;
using System;
using System.Runtime.Serialization;

namespace Garvevex.Components.Soap
{

    public class SoapException : Exception
    {
        public SoapFault SoapFault { get; set; }

        public SoapException()
        {

        }

        public SoapException(string message) : base(message)
        {

        }

        /// <summary>
        /// Nothing is passed to the base constructor, so Message keeps the default Exception text.
        /// </summary>
        public SoapException(SoapFault soapFault)
        {
            SoapFault = soapFault;
        }

        public SoapException(string message, Exception innerException) : base(message, innerException)
        {

        }

        protected SoapException(SerializationInfo info, StreamingContext context) : base(info, context)
        {

        }



    }
}
