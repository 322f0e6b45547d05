/*
 * Builds the licence API's input-error exceptions and names three fault codes by casting
 * CLCResponseCodes members to int, so the service's codes are the same numbers as the client's
 * enum. Each factory returns, rather than throws, an InvalidInputException wrapping a ClcMessage
 * with code CLC_INVALID_INPUT, a format text and an argument array. The format text is a resource
 * text followed by placeholders for the parameter name and, where given, a detail.
 */
using Evvedor.Common.Dto.Common.Exceptions;
using Evvedor.Common.Exceptions;
using Evvedor.Service.Constants.Properties;
using Codes = Evvedor.Common.Service.ServerMessageCodes.CLCResponseCodes;

namespace Evvedor.Service.LicenseService.Common
{
    /// <summary>
    /// The licence service's fault codes, in the numbering of the client's CLCResponseCodes (028).
    /// </summary>
    public static class ExceptionCodes
    {
        public const int AUTHORIZATION_ERROR = (int)Codes.CLC_AUTHORIZATION_FAILED;
        public const int APP_NOT_COMPATIBLE = (int)Codes.CLC_INCOMPATIBLE_WITH_MLDA;
        public const int UNKNOWN_EXCEPTION = (int)Codes.CLC_INTERNAL_SERVER_ERROR;
    }

    /// <summary>
    /// Input errors of the API, raised as InvalidInputException (InvalidInputFault on the wire).
    /// </summary>
    public static class Error
    {
        public static InvalidInputException ApiParameterMissing(string parameterName)
        {
            // The format ends in ": {0}", and the single argument is the parameter name.
            return new InvalidInputException(new ClcMessage((int)Codes.CLC_INVALID_INPUT, Resource.ERROR_CLC_API_PARAMETER_MISSING + ": {0}", new[] { parameterName }));
        }

        public static InvalidInputException ApiParameterInvalid(string parameterName)
        {
            return new InvalidInputException(new ClcMessage((int)Codes.CLC_INVALID_INPUT, Resource.ERROR_CLC_API_PARAMETER_INVALID + ": {0}", new[] { parameterName }));
        }

        public static InvalidInputException ApiParameterInvalid(string parameterName, string detail)
        {
            // The detail follows the name after a period: the format ends in ": {0}. {1}", with
            // arguments such as "sku" and "too long".
            return new InvalidInputException(new ClcMessage((int)Codes.CLC_INVALID_INPUT, Resource.ERROR_CLC_API_PARAMETER_INVALID + ": {0}. {1}", new[] { parameterName, detail }));
        }
    }
}
