#region "Namespace of Assemblies"

using System;
using System.ServiceModel;

#endregion " Namespace of Assemblies"

namespace Evvedor.Common.Service
{
    /// <summary>
    ///     The following message codes are returned from both client CLC and the licensing service whenever
    ///     it encounters an error.
    /// </summary>
    public class ServerMessageCodes
    {
        // This table lists the client CLC return codes. These codes can be returned from
        // the licensing service also to denote the exceptions in user input and environment.
        /// <summary>
        ///     CLC Response codes.
        /// </summary>
        public enum CLCResponseCodes
        {
            /// <summary>
            ///     Product Online License Validation Failed
            /// </summary>
            CLC_ONLINE_LICENSE_PKEY_INVALID = 100,

            /// <summary>
            ///     No More allowed machines to activate
            /// </summary>
            CLC_ONLINE_NOMORE_ACTIVATIONS_ALLOWED,

            /// <summary>
            ///     License Period Expired
            /// </summary>
            CLC_ONLINE_LICENSE_PERIOD_EXPIRED,

            /// <summary>
            ///     Unlock key product not matching with SKU
            /// </summary>
            CLC_ONLINE_PKEY_MISMATCH,

            /// <summary>
            ///     License start date is yet to reach
            /// </summary>
            CLC_ONLINE_FUTURE_START_DATE,

            /// <summary>
            ///     License start date is yet to reach
            /// </summary>
            CLC_OFFLINE_FUTURE_START_DATE,

            /// <summary>
            ///     Activation content validation failed
            /// </summary>
            CLC_OFFLINE_BAD_ACTIVATION_CONTENT,

            /// <summary>
            ///     Given activation content mismatch with lock code
            /// </summary>
            CLC_OFFLINE_LOCK_CODE_MISMATCH,

            /// <summary>
            ///     Activation content does not match with Evvedor
            ///     Product/Channel license details
            /// </summary>
            CLC_OFFLINE_ACTIVATION_CONTENT_MISMATCH,

            /// <summary>
            ///     License expired
            /// </summary>
            CLC_OFFLINE_LICENSE_PERIOD_EXPIRED,

            /// <summary>
            ///     Activation content already revoked
            /// </summary>
            CLC_OFFLINE_ACTIVATION_CONTENT_REVOKED_EARLIER,

            /// <summary>
            ///     License revocation failed for online activation.
            /// </summary>
            CLC_ONLINE_REVOKE_NOT_ALLOWED,

            /// <summary>
            ///     Deactivation content validation failed
            /// </summary>
            CLC_OFFLINE_BAD_DEACTIVATION_CONTENT,

            /// <summary>
            ///     Deactivation Content does not match with User input
            /// </summary>
            CLC_OFFLINE_DEACTIVATION_CONTENT_MISMATCH,

            /// <summary>
            ///     Invalid User input
            /// </summary>
            CLC_INVALID_INPUT,

            /// <summary>
            ///     Already License(s) are revoked
            /// </summary>
            CLC_ONLINE_LICENSE_REVOKED_EARLIER,

            /// <summary>
            ///     License expire in past
            /// </summary>
            CLC_BAD_GRACE_LICENSE,

            /// <summary>
            ///     License aid does not match with imported activation content.
            /// </summary>
            CLC_OFFLINE_DEACTIVATION_AID_MISMATCH,

            /// <summary>
            ///     System ID read system exception
            /// </summary>
            CLC_READSYSTEMID_SYSTEM_EXCEPTION = 200,

            /// <summary>
            ///     Given Deactivation Content is of different machine
            /// </summary>
            CLC_DEACTIVATE_DIFFERENT_LOCK_INFO,

            /// <summary>
            ///     Access denied write license release file
            /// </summary>
            CLC_ACCESS_DENIED_CREATE_LICENSE_RELEASE_FILE,

            /// <summary>
            ///     Write license release file failed
            /// </summary>
            CLC_CREATE_LICENSE_RELEASE_FILE_FAILED,

            /// <summary>
            ///     Given "Revocation Ticket" Unregisted Failed
            /// </summary>
            CLC_INVALID_REVOCATIONTICKET,

            /// <summary>
            ///     Licensing Service Not Statred
            ///     This service must be started prior to attempting the Activation/Deactivation routines.
            ///     If the service is not running then a FaultException exception will be thrown.
            /// </summary>
            CLC_SERVICE_NOT_STARTED,

            /// <summary>
            ///     Internal server error.
            /// </summary>
            CLC_INTERNAL_SERVER_ERROR,

            /// <summary>
            ///     License Authorization Failed
            /// </summary>
            CLC_AUTHORIZATION_FAILED,

            /// <summary>
            ///     Unusual start grace period mismatch
            /// </summary>
            CLC_START_GRACE_MISMATCH,

            /// <summary>
            ///     LICENSE ID or AID or Date Mismatche with current activation
            /// </summary>
            CLC_START_GRACE_INVALID_LICENSE,

            /// <summary>
            ///     License Grace period exhausted
            /// </summary>
            CLC_START_GRACE_EXHAUSTED = 211,

            /// <summary>
            ///     Product or License content authorized failed
            /// </summary>
            CLC_UNAUTHORIZED_ASSEMBLY,

            /// <summary>
            ///     License Format Incompatible with help of MLDA
            /// </summary>
            CLC_INCOMPATIBLE_WITH_MLDA,

            /// <summary>
            ///     Exception in reading Machine tag
            /// </summary>
            CLC_MACHINE_TAG_READ_EXCEPTION,

            /// <summary>
            ///     Exception in saving Machine tag
            /// </summary>
            CLC_MACHINE_TAG_SAVE_EXCEPTION,

            /// <summary>
            ///     Exception in saving First Use timestamp in MachineTag
            /// </summary>
            CLC_MACHINE_TAG_TIME_SAVE_EXCEPTION,

            /// <summary>
            ///     SWM Failed to set the machine tag.
            /// </summary>
            CLC_MACHINE_TAG_SWM_SET_EXCEPTION = 218,

            /// <summary>
            ///     No Machine tag found in the system
            /// </summary>
            CLC_MACHINE_TAG_NOT_FOUND,

            /// <summary>
            ///     License does not permit online activation
            /// </summary>
            CLC_ONLINE_LICENSING_DISABLED,

            /// <summary>
            ///     Proxy Server Authentication Error
            /// </summary>
            CLC_PROXY_AUTHENTICATION_ERROR = 300,

            /// <summary>
            ///     No Internet Connection
            /// </summary>
            CLC_NO_INTERNET_ERROR,

            /// <summary>
            ///     Agent(SWMAPI) is no longer responding or not available
            ///     at the specified address
            /// </summary>
            CLC_SWMAPI_UNAVAILABLE = 400,

            /// <summary>
            ///     Agent response timed-out
            /// </summary>
            CLC_SWMAPI_TIMEOUT,

            // The names the client (024, 034) uses for the codes above.
            ActivatePKeyInvalid = CLC_ONLINE_LICENSE_PKEY_INVALID,
            ActivateNoMoreActivationAllowed = CLC_ONLINE_NOMORE_ACTIVATIONS_ALLOWED,
            ActivateEntitlementValidityPeriodExpired = CLC_ONLINE_LICENSE_PERIOD_EXPIRED,
            ActivatePKeyMismatch = CLC_ONLINE_PKEY_MISMATCH,
            ActivateOnlineLicenseStartDate = CLC_ONLINE_FUTURE_START_DATE,
            ActivateOfflineLicenseStartDate = CLC_OFFLINE_FUTURE_START_DATE,
            InvalidActivationFileContentError = CLC_OFFLINE_BAD_ACTIVATION_CONTENT,
            ActivationFile_MismatchOnLockCode = CLC_OFFLINE_LOCK_CODE_MISMATCH,
            OfflineActivationNotMatchFeatureError = CLC_OFFLINE_ACTIVATION_CONTENT_MISMATCH,
            ActivateOfflineEntitlementValidityPeriodExpired = CLC_OFFLINE_LICENSE_PERIOD_EXPIRED,
            OfflineLicenseRevokedEarlier = CLC_OFFLINE_ACTIVATION_CONTENT_REVOKED_EARLIER,
            Revoke_NotAllowed = CLC_ONLINE_REVOKE_NOT_ALLOWED,
            InvalidDectivationFileContentError = CLC_OFFLINE_BAD_DEACTIVATION_CONTENT,
            OfflineDeactivationNotMatchFeatureError = CLC_OFFLINE_DEACTIVATION_CONTENT_MISMATCH,
            LicenseRevokedEarlier = CLC_ONLINE_LICENSE_REVOKED_EARLIER,
            Deactivate_AID_Mismatch = CLC_OFFLINE_DEACTIVATION_AID_MISMATCH,
            Deactivate_LockCode_Mismatch = CLC_DEACTIVATE_DIFFERENT_LOCK_INFO,
            GenerateDectivationFileLockcodeMismatchError = CLC_ACCESS_DENIED_CREATE_LICENSE_RELEASE_FILE,
            GenerateDectivationFileInvalidActivationIdError = CLC_CREATE_LICENSE_RELEASE_FILE_FAILED,
            CLCServicesNotRunning = CLC_SERVICE_NOT_STARTED,
            GeneralError = CLC_INTERNAL_SERVER_ERROR,
            StartGraceLicenseLockCodeMismatchError = CLC_START_GRACE_MISMATCH,
            StartGraceLicenseInvalidGraceError = CLC_START_GRACE_INVALID_LICENSE,
            StartGraceLicenseExhausted = CLC_START_GRACE_EXHAUSTED,
            FailedToExtractPartnerScopeInformation = CLC_MACHINE_TAG_NOT_FOUND,
            ProxyAuthenticationFailed = CLC_PROXY_AUTHENTICATION_ERROR,
            NetworkConnectionError = CLC_NO_INTERNET_ERROR,
            SWMServerError = CLC_SWMAPI_UNAVAILABLE,
            RequestTimeout = CLC_SWMAPI_TIMEOUT,

            // Codes of the client's calls to the product update service and the SWM API.
            NoResponse = 600,
            ServerError,
            ServerDownCode,
            Error,
            UsernameExistedButEmailMismatch,
            ProductUpdateServiceLocallyDownCode,

            // Failures of the local MLDA licence cache.
            MissingConfigurationInMlda,
            FailedToCheckIntergrityLocalCache,
            InconsitenceLocalCache,
            FailedToUpdateLocalCache
        };

        /// <summary>
        ///     HTTP status code ranges.
        /// </summary>
        public static class HttpStatusCodes
        {
            public enum InformationalCodes
            {
                SC_CONTINUE = 100
            }

            public enum RedirectionCodes
            {
                SC_MULTIPLE_CHOICES = 300
            }

            public enum ClientErrorCodes
            {
                SC_BAD_REQUEST = 400,
                SC_UNAUTHORIZED = 401
            }
        }
    }
}
