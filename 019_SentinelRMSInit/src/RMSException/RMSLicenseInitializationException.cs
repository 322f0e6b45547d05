/*
 * Carries a numeric status code and a text message for license initialization failures; both are
 * kept in private fields apart from Exception.Message and read through getErrorCode and
 * getErrorMessage.
 */
using System;

namespace SentinelRMSInit.RMSException
{
    public class RMSLicenseInitializationException : Exception
    {
        uint ErrorCode;
        string ErrorMessage;

        public RMSLicenseInitializationException(uint errorCode, string errorMessage)
        {
            this.ErrorCode = errorCode;
            this.ErrorMessage = errorMessage;

        }

        /// <summary>
        /// Sets code 0 and an empty message.
        /// </summary>
        public RMSLicenseInitializationException()
        {
            this.ErrorCode = 0;
            this.ErrorMessage = "";

        }

        public uint getErrorCode()
        {
            return this.ErrorCode;
        }

        public String getErrorMessage()
        {
            return this.ErrorMessage;
        }
    }// end of class RMSLicenseInitializationException

}
