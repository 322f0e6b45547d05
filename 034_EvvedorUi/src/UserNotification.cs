/*
 * Turns a numeric response code, received as a string, into a translated message for the user. The
 * static constructor fills two lookup tables once, mapping license-client codes and product-update
 * codes to resource strings, before any call reads them. GetNotification parses the code and uses
 * the license-client table when the number is a defined value of that enum. Otherwise it treats
 * the number as a product-update code, then passes the chosen resource string to
 * TranslationSource. Any failure along the way, such as a non-numeric code or a code with no table
 * entry, falls back to the general-error message.
 */
namespace Evvedor.Ui
{
    using System;
    using System.Collections.Generic;

    using Evvedor.Common.Service;
    using Evvedor.Ui.Common;
    using Evvedor.Ui.Properties;

    /// <summary>
    /// Creates user notification based on the service action
    /// </summary>
    public static class UserNotification
    {
        /// <summary>
        /// Maps CLCResponseCodes to Notification Message.
        /// </summary>
        private static readonly Dictionary<ServerMessageCodes.CLCResponseCodes, string> LicensesModuleMessageMapper = new Dictionary<ServerMessageCodes.CLCResponseCodes, string>();

        /// <summary>
        /// Maps <see cref="ProductUpdateResponseCode"/> to Notification Message.
        /// </summary>
        private static readonly Dictionary<ProductUpdateResponseCode, string> ProductUpdateMessageMapper = new Dictionary<ProductUpdateResponseCode, string>();

        /// <summary>
        /// Initializes static members of the <see cref="UserNotification"/> class.
        /// </summary>
        static UserNotification()
        {
            // Both tables are written only here, and a static constructor runs before the first
            // member access, so GetNotification never sees them empty.
            MapResponseCodes();
            MapProductUpdateResponseCodes();
        }

        /// <summary>
        /// Gets notification mapped to a <paramref name="clcResponseCode"/>.
        /// </summary>
        /// <param name="clcResponseCode">
        /// The common license client response code.
        /// </param>
        /// <param name="isMultipleFileSeleted">
        /// True if file count > 1
        /// </param>
        /// <returns>
        /// Mapped notification.
        /// </returns>
        public static string GetNotification(string clcResponseCode, bool isMultipleFileSeleted = false)
        {
            var notification = string.Empty;

            try
            {
                // int.Parse throws on null, empty, non-numeric or out-of-range input; each of
                // those lands in the catch below and yields the general-error message, so "abc"
                // gives the unexpected-process-error text.
                var responseCode = int.Parse(clcResponseCode);

                // This is checked before any table lookup, so with several files selected it
                // replaces the single-file invalid-content message; the early return translates
                // its resource string directly. Because & does not short-circuit, both operands
                // are evaluated.
                if (responseCode == Convert.ToInt32(ServerMessageCodes.CLCResponseCodes.InvalidActivationFileContentError) & isMultipleFileSeleted)
                {
                    // Multiple activation file selection error message
                    return TranslationSource.Instance[Resource.SAM_ValidationMsgActivateionFileReadError];
                }

                // CLC accepts two types of response codes 'CLCResponseCodes' and 'ProductUpdateResponseCode'
                if (Enum.IsDefined(typeof(ServerMessageCodes.CLCResponseCodes), responseCode))
                {
                    // Reached only when Enum.IsDefined finds the number in CLCResponseCodes, so a
                    // value defined in both enums always resolves through this table; a defined
                    // code that was never added here makes the indexer throw KeyNotFoundException,
                    // which falls back to the general error.
                    var typedResponseCode = (ServerMessageCodes.CLCResponseCodes)responseCode;
                    notification = LicensesModuleMessageMapper[typedResponseCode];
                }
                else
                {
                    // Any number not defined in CLCResponseCodes is cast with no range check; the
                    // cast cannot fail, so an unknown code is caught only when the lookup below
                    // throws, giving the general error.
                    var typedResponseCode = (ProductUpdateResponseCode)responseCode;
                    notification = ProductUpdateMessageMapper[typedResponseCode];
                }
            }
            catch (Exception)
            {
                // GeneralError is the first entry MapResponseCodes adds, so this fallback lookup
                // finds it.
                notification = LicensesModuleMessageMapper[ServerMessageCodes.CLCResponseCodes.GeneralError];
            }

            // The chosen resource string is used as the key into TranslationSource, whose culture
            // UserProfile.LoadCulture sets from the user's preference.
            return TranslationSource.Instance[notification];
        }

        /// <summary>
        /// Maps <see cref="ServerMessageCodes.CLCResponseCodes"/> codes with corresponding message.
        /// </summary>
        private static void MapResponseCodes()
        {
            // Dictionary.Add throws on a repeated key, which would make the static constructor
            // fail and leave the class unusable, so each code may appear only once; several codes
            // share one message, as the release-file and internal-error entries below do.
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.GeneralError, Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.ActivatePKeyInvalid, Resource.SAM_USERMSG_ACTIVATE_PKEY_INVALID);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.ActivateNoMoreActivationAllowed, Resource.SAM_USERMSG_ACTIVATE_NOMORE_ACTIVATIONS_ALLOWED);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.ActivatePKeyMismatch, Resource.SAM_USERMSG_ACTIVATE_PKEY_MISMATCH);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.ActivateEntitlementValidityPeriodExpired, Resource.SAM_USERMSG_ACTIVATE_ENTITLEMENT_VALIDITY_PERIOD_EXPIRED);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.ActivateOnlineLicenseStartDate, Resource.SAM_ONLINE_LICENSE_START_DATE_NOT_REACHED);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.LicenseRevokedEarlier, Resource.SAM_USERMSG_ACTIVATE_ONLINE_LICENSE_REVOKED_EARLIER);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.OfflineActivationNotMatchFeatureError, Resource.SAM_ValidationMsgOfflineActivationNotMatchFeatureError);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.InvalidActivationFileContentError, Resource.SAM_ValidationMsgInvalidActivationFileContent);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.ActivationFile_MismatchOnLockCode, Resource.SAM_ActivationFile_MismatchOnLockCode);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.ActivateOfflineEntitlementValidityPeriodExpired, Resource.SAM_USERMSG_ACTIVATE_OFFLINE_ENTITLEMENT_VALIDITY_PERIOD_EXPIRED);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.ActivateOfflineLicenseStartDate, Resource.SAM_OFFLINE_LICENSE_START_DATE_NOT_REACHED);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.OfflineLicenseRevokedEarlier, Resource.SAM_USERMSG_ACTIVATE_OFFLINE_LICENSE_REVOKED_EARLIER);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.StartGraceLicenseLockCodeMismatchError, Resource.SAM_USERMSG_START_GRACE_LICENSE_MISMATCH_ERROR);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.StartGraceLicenseInvalidGraceError, Resource.SAM_USERMSG_START_GRACE_LICENSE_INVALID_ERROR);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.StartGraceLicenseExhausted, Resource.SAM_USERMSG_START_GRACE_LICENSE_EXHAUSTED_WARNING);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.GenerateDectivationFileLockcodeMismatchError, Resource.SAM_LICENSERELEASEFILE_CREATE_FAILED);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.GenerateDectivationFileInvalidActivationIdError, Resource.SAM_LICENSERELEASEFILE_CREATE_FAILED);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.InvalidDectivationFileContentError, Resource.SAM_ValidationMsgInvalidDectivationFileContent);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.OfflineDeactivationNotMatchFeatureError, Resource.SAM_ValidationMsgOfflineDeactivationNotMatchFeatureError);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.Revoke_NotAllowed, Resource.SAM_USERMSG_REVOKE_NOT_ALLOWED);
            // UiHelper.HandleException shows its own dialog for NetworkConnectionError without
            // calling GetNotification, so that path never reaches this entry.
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.NetworkConnectionError, Resource.SAM_USERMSG_NO_INTERNET_CONNECTION);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.CLCServicesNotRunning, Resource.SAM_CLCNOT_RUNNING);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.SWMServerError, Resource.SAM_USERMSG_SWM_SERVER_ERROR);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.RequestTimeout, Resource.SAM_USERMSG_SWM_CONNECTION_TIMEOUT);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.Deactivate_AID_Mismatch, Resource.SAM_USERMSG_DEACTIVATE_AID_MISMATCH);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.Deactivate_LockCode_Mismatch, Resource.SAM_USERMSG_DEACTIVATE_LOCKCODE_MISMATCH);
            // The configuration and local-cache failures on this and the next three lines all map
            // to the same generic internal-error message.
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.MissingConfigurationInMlda, Resource.SAM_Internal_Error);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.FailedToCheckIntergrityLocalCache, Resource.SAM_Internal_Error);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.InconsitenceLocalCache, Resource.SAM_Internal_Error);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.FailedToUpdateLocalCache, Resource.SAM_Internal_Error);
            LicensesModuleMessageMapper.Add(ServerMessageCodes.CLCResponseCodes.FailedToExtractPartnerScopeInformation, Resource.SAM_USERMSG_MACHINE_TAG_NOT_FOUND);
        }

        /// <summary>
        /// Maps code to corresponding message.
        /// </summary>
        private static void MapProductUpdateResponseCodes()
        {
            // Apart from this entry and the save-path-not-found entry, each product-update code
            // maps to the unexpected-process-error message; a save path that is not found is
            // reported as a lack of free drive space.
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.UpdateProcessNotRunning, Resource.SAM_UPDATESERVICENOT_RUNNING);
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.ReleaseEolProductNotFoundError, Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR);
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.UpdateIdentifierNotFoundError, Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR);
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.AuthExpiredLicenseNotFoundError, Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR);
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.UpdateSavePathEmptyError, Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR);
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.UpdateSavePathNotFoundError, Resource.SAM_DOWNLOAD_NO_FREE_SPACE_FOUND_ON_DRIVE);
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.UpdateSavePathInvalidError, Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR);
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.DownloaderUpdateSavePathEmptyError, Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR);
            ProductUpdateMessageMapper.Add(ProductUpdateResponseCode.UpdateFileNotFoundLocallyError, Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR);
        }
    }
}
