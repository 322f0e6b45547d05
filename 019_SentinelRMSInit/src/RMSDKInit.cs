/*
 * Wraps the two native initialization calls so that any nonzero status or runtime failure surfaces
 * as RMSLicenseInitializationException instead of a return value. Each method calls the native
 * function and throws on a nonzero code, then catches its own throw to add its method name to the
 * message.
 */
using System;
using SentinelRMSInit.Constants;
using SentinelRMSInit.Interface;
using SentinelRMSInit.RMSException;

namespace SentinelRMSInit
{
    public class RMSDKInit
    {
        /// <summary>
        /// Returns 0 only on success and never returns a nonzero code. Example: a native result of
        /// 0x20 is thrown with an empty message, caught below, and rethrown with code 0x20 and the
        /// message ":sntlInitStandaloneSystem".
        /// </summary>
        public uint sntlInitStandaloneSystem(string GUID, string featN, string featV)
        {
            uint errCode = 0;

            try
            {
                errCode = LSInitAPI.sntlInitStandaloneSystem(GUID, featN, featV);
                //Checking if API returned error code if
                if (errCode != 0)
                {
                    throw new RMSLicenseInitializationException(errCode, "");
                }
                //If API did not thrown any exception
                return errCode;
            }
            catch (RMSLicenseInitializationException e)
            {
                throw new RMSLicenseInitializationException(errCode, e.getErrorMessage() + ":sntlInitStandaloneSystem");
            }
            catch (Exception ex)
            {
                // Reached when the native call itself fails, such as a missing DLL or entry point;
                // errCode is then still 0, so code 501 is used.
                if (errCode != 0)
                    throw new RMSLicenseInitializationException(errCode, ex.ToString() + ":sntlInitStandaloneSystem");
                else
                    throw new RMSLicenseInitializationException(ConstantInit.VLS_SYSTEM_EXCEPTION, ex.ToString() + ":sntlInitStandaloneSystem");

            }
        }

        /// <summary>
        /// Same throw-and-rethrow flow as the standalone call, with no arguments passed.
        /// </summary>
        public uint sntlInitNetworkSystem()
        {
            uint errCode = 0;

            try
            {
                errCode = LSInitAPI.sntlInitNetworkSystem();

                //Checking if API returned error code if
                if (errCode != 0)
                {
                    throw new RMSLicenseInitializationException(errCode, "");
                }
                //If API did not thrown any exception
                return errCode;
            }
            catch (RMSLicenseInitializationException e)
            {
                throw new RMSLicenseInitializationException(errCode, e.getErrorMessage() + ":sntlInitNetworkSystem");
            }
            catch (Exception ex)
            {
                if (errCode != 0)
                    throw new RMSLicenseInitializationException(errCode, ex.ToString() + ":sntlInitNetworkSystem");
                else
                    throw new RMSLicenseInitializationException(ConstantInit.VLS_SYSTEM_EXCEPTION, ex.ToString() + ":sntlInitNetworkSystem");

            }
        }

    }//end of class RMSDKInit
}
