/*
 * Dials and hangs up a connection through two functions exported by a native library. The dial
 * result is turned into an audit string that describes the failure. Connect dials only when the
 * connection info asks for forwarding over dial, and HangUp passes straight to the native call.
 */
using System.Runtime.InteropServices;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.EventManagement.EventRouting;
using log4net;

namespace SolreTra.GarvevexIII.Communication
{
    public class AdsDialupConnection
    {
        /// <summary>
        /// Only ADSDIAL_SUCCESS has its own case in Connect; results 1 and 2 fall to the default
        /// branch and report ADSCD_TRY_AGAIN.
        /// </summary>
        private const int ADSDIAL_SUCCESS = 0;
        private const int ADSDIAL_RETRY = 1;
        private const int ADSDIAL_ERROR = 2;

        /// <summary>
        /// Native error codes that Connect maps to a specific audit string; any other nonzero code
        /// gets ADSCD_TRY_AGAIN.
        /// </summary>
        private const int ERROR_DEVICE_DOES_NOT_EXIST = 608;
        private const int ERROR_HARDWARE_FAILURE = 630;
        private const int ERROR_DEVICE_NOT_READY = 666;
        private const int ERROR_NO_DIALTONE = 680;
        private const int ERROR_AUTHENTICATION_FAILURE = 691;




        /// <summary>
        /// Public, so other code can refer to the same library name that the two imports below bind
        /// to.
        /// </summary>
        public const string NativeDll = "MSEA_Supv.dll";
        [DllImport(NativeDll, EntryPoint = "dialADS")]
        private static extern int dialADS();

        [DllImport(NativeDll, EntryPoint = "hangUpADS")]
        private static extern int hangUpADS();


        /// <summary>
        /// Returns true with a null description when no dial is needed or dialADS returns 0.
        /// Returns false with a null description when the info is null. Example: a dial result of
        /// 680 sets ADSCD_NO_DIALTONE and returns false.
        /// </summary>
        public static bool Connect(IAdsConnectionInfo adsConnectionInfo, out AuditStrings? errorDescription)
        {
            errorDescription = null;

            if (adsConnectionInfo == null)
            {
                return false;
            }

            if (adsConnectionInfo.WillForwardOverDial)
            {
                int retVal = 0;

                retVal = dialADS();

                switch (retVal)
                {
                    case ADSDIAL_SUCCESS:
                        return true;
                    case ERROR_NO_DIALTONE:
                        errorDescription = AuditStrings.ADSCD_NO_DIALTONE;
                        break;
                    case ERROR_DEVICE_NOT_READY:
                        errorDescription = AuditStrings.ADSCD_DEVICE_NOT_READY;
                        break;
                    case ERROR_HARDWARE_FAILURE:
                        errorDescription = AuditStrings.ADSCD_HARDWARE_FAILURE;
                        break;
                    case ERROR_DEVICE_DOES_NOT_EXIST:
                        errorDescription = AuditStrings.ADSCD_DEVICE_DOESNOT_EXIST;
                        break;
                    case ERROR_AUTHENTICATION_FAILURE:
                        errorDescription = AuditStrings.ADSCD_AUTHENTICATION_FAILURE;
                        break;
                    default:
                        errorDescription = AuditStrings.ADSCD_TRY_AGAIN;
                        break;
                }

                return false;
            }

            return true;
        }

        /// <summary>
        /// The native return value is discarded, so a failed hang-up is not reported to the caller.
        /// </summary>
        public static void HangUp()
        {
            hangUpADS();
        }
    }
}
