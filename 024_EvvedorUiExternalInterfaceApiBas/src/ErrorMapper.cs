/*
 * Translates a numeric status or error code from the remote API into a CLCResponseCodes value,
 * returned as an int. A static lookup table, filled once by the static constructor, is consulted
 * first. Codes not in the table fall back to HTTP-range rules, so an explicit entry always
 * overrides its range. ApiBase uses this for statuses it has no specific handling for.
 */
using Evvedor.Common.Service;
using System.Collections.Generic;

namespace Evvedor.Ui.ExternalInterface.ApiBase
{
    /// <summary>
    /// Map SWM api error to CLC response code.
    /// </summary>
   public static class ErrorMapper
    {
        /// <summary>
        /// A single key space that mixes small API error numbers with HTTP statuses such as 401,
        /// 429 and 503.
        /// </summary>
        private static readonly Dictionary<int, ServerMessageCodes.CLCResponseCodes> Mapper;
        /// <summary>
        /// Runs once, before first use; adding a duplicate key in MapSwmApiErrors would throw here
        /// and make every later use of ErrorMapper fail with a TypeInitializationException.
        /// </summary>
        static ErrorMapper()
        {
            Mapper = new Dictionary<int, ServerMessageCodes.CLCResponseCodes>();
            MapSwmApiErrors();
        }

        /// <summary>
        /// Provide clc response code against swm api response code.
        /// </summary>
        /// <param name="swmApiStatusCode">Swm api statu code.</param>
        /// <returns>CLC response code</returns>
        public static int GetClcResponseCode(int swmApiStatusCode)
        {
            try
            {
                // The table lookup comes before the range checks, so 502 and 503 return their
                // mapped value rather than ServerDownCode.
                if (Mapper.ContainsKey(swmApiStatusCode))
                    return (int)Mapper[swmApiStatusCode];

                // A 500 that is not in the table becomes ServerError.
                if (swmApiStatusCode == 500)
                    return (int)ServerMessageCodes.CLCResponseCodes.ServerError; // Unknown Error

                // Other 5xx codes in the range 501 to 599 become ServerDownCode; for example, 504
                // is not in the table and lands here.
                if (swmApiStatusCode > 500 && swmApiStatusCode < 600)
                    return (int)ServerMessageCodes.CLCResponseCodes.ServerDownCode; // Down Code

                // The range bounds come from the ServerMessageCodes constants; the upper limits
                // are exclusive, so 499 itself fails this test.
                if (swmApiStatusCode >= (int)ServerMessageCodes.HttpStatusCodes.InformationalCodes.SC_CONTINUE && 
                    swmApiStatusCode < 200 ||
                    (swmApiStatusCode >= (int)ServerMessageCodes.HttpStatusCodes.RedirectionCodes.SC_MULTIPLE_CHOICES &&
                    swmApiStatusCode < (int)ServerMessageCodes.HttpStatusCodes.ClientErrorCodes.SC_BAD_REQUEST) ||
                    (swmApiStatusCode >= (int)ServerMessageCodes.HttpStatusCodes.ClientErrorCodes.SC_UNAUTHORIZED &&
                    swmApiStatusCode < 499))
                    return (int)ServerMessageCodes.CLCResponseCodes.Error; // Error

                // Anything else, including 499 and codes of 600 or more, falls back to
                // ServerError.
                return (int)ServerMessageCodes.CLCResponseCodes.ServerError;
            }
            catch 
            {
                // Any exception during the lookup also yields ServerError, so the method never
                // throws to ApiBase.
                return (int)ServerMessageCodes.CLCResponseCodes.ServerError;
            }
        }

        /// <summary>
        /// Each key must be unique, since Dictionary.Add throws on duplicates.
        /// </summary>
        private static void MapSwmApiErrors()
        {
            // Many unrelated API codes collapse to NoResponse, so a caller cannot tell them apart
            // after mapping.
            Mapper.Add(1, ServerMessageCodes.CLCResponseCodes.NoResponse);
            // Some targets are cast from bare integers, so the result can be a value that has no
            // named CLCResponseCodes member.
            Mapper.Add(9, (ServerMessageCodes.CLCResponseCodes)100);
            Mapper.Add(11, ServerMessageCodes.CLCResponseCodes.NoResponse);
            Mapper.Add(12, (ServerMessageCodes.CLCResponseCodes)101);
            Mapper.Add(14, ServerMessageCodes.CLCResponseCodes.NoResponse);
            Mapper.Add(18, (ServerMessageCodes.CLCResponseCodes)103);
            Mapper.Add(657, (ServerMessageCodes.CLCResponseCodes)102);
            Mapper.Add(2, ServerMessageCodes.CLCResponseCodes.NoResponse); // InvalidMachineBoxid
            Mapper.Add(16, ServerMessageCodes.CLCResponseCodes.NoResponse); //InvalidConfigurationId 
            Mapper.Add(17, ServerMessageCodes.CLCResponseCodes.NoResponse); //InvalidLocationId 
            Mapper.Add(3, ServerMessageCodes.CLCResponseCodes.NoResponse); //InactiveSignature 
            Mapper.Add(693, ServerMessageCodes.CLCResponseCodes.NoResponse); //ZeroPermsission
            Mapper.Add(4, ServerMessageCodes.CLCResponseCodes.NoResponse); //NeedUpgradeVersion 
            Mapper.Add(663, ServerMessageCodes.CLCResponseCodes.NoResponse); //InvalidVersionField 
            Mapper.Add(5, ServerMessageCodes.CLCResponseCodes.NoResponse); //FileExpired
            Mapper.Add(6, ServerMessageCodes.CLCResponseCodes.NoResponse); // InvalidPasswordOption 
            Mapper.Add(699, ServerMessageCodes.CLCResponseCodes.NoResponse); // BadInterfaceParameter
            Mapper.Add(702, ServerMessageCodes.CLCResponseCodes.UsernameExistedButEmailMismatch);//UsernameExistedButEmailMismatch
            Mapper.Add(19, (ServerMessageCodes.CLCResponseCodes)219); //InvalidPermissionLocation
            Mapper.Add(21, ServerMessageCodes.CLCResponseCodes.NoResponse); //NotPermittedSource
            Mapper.Add(20, (ServerMessageCodes.CLCResponseCodes)114);
            Mapper.Add(401, ServerMessageCodes.CLCResponseCodes.NoResponse);//NoLoggin
            Mapper.Add(406, ServerMessageCodes.CLCResponseCodes.NoResponse);//NotAcceptable
            Mapper.Add(407, (ServerMessageCodes.CLCResponseCodes)300);
            Mapper.Add(415, ServerMessageCodes.CLCResponseCodes.NoResponse);
            Mapper.Add(429, (ServerMessageCodes.CLCResponseCodes)400);//TooManyRequests
            Mapper.Add(502, (ServerMessageCodes.CLCResponseCodes)400);
            Mapper.Add(503, (ServerMessageCodes.CLCResponseCodes)400);
            Mapper.Add(7, ServerMessageCodes.CLCResponseCodes.NoResponse);//InvalidLicenseType
        }
    }
}
