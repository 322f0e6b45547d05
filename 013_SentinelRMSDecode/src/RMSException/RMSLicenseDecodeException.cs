/*
 * Carries a native uint return code and message text, read back through getErrorCode and
 * getErrorMessage; because neither constructor passes the text to the base class,
 * Exception.Message keeps its default.
 */
using System;

namespace SentinelRMSDecode.RMSException
{
    public class RMSLicenseDecodeException : Exception
    {
        private uint ErrorCode;
        private string ErrorMessage;

        public RMSLicenseDecodeException(uint errorCode, string errorMessage)
        {
            ErrorCode = errorCode;
            ErrorMessage = errorMessage;
        }

        public RMSLicenseDecodeException()
        {
            ErrorCode = 0;
            ErrorMessage = "";
        }

        public uint getErrorCode()
        {
            return ErrorCode;
        }
        public string getErrorMessage()
        {
            return ErrorMessage;
        }
    }
}
