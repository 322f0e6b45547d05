//------------------------------------------------------------------------------
// Strongly typed access to Properties/Resource.resx (the form ResXFileCodeGenerator writes).
//------------------------------------------------------------------------------
namespace Evvedor.Ui.Properties
{
    using System.Globalization;
    using System.Resources;

    public class Resource
    {
        private static ResourceManager resourceMan;

        public static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("Evvedor.Ui.Properties.Resource", typeof(Resource).Assembly);
                }
                return resourceMan;
            }
        }

        public static CultureInfo Culture { get; set; }

        public static string API_INTERNAL_SERVER_ERROR => ResourceManager.GetString("API_INTERNAL_SERVER_ERROR", Culture);

        public static string API_PROXY_AUTHENTICATION_ERROR => ResourceManager.GetString("API_PROXY_AUTHENTICATION_ERROR", Culture);

        public static string API_SWMAPI_UNAVAILABLE => ResourceManager.GetString("API_SWMAPI_UNAVAILABLE", Culture);

        public static string CLC_NO_INTERNET_ERROR => ResourceManager.GetString("CLC_NO_INTERNET_ERROR", Culture);

        public static string commerce => ResourceManager.GetString("commerce", Culture);

        public static string Licensed => ResourceManager.GetString("Licensed", Culture);

        public static string None => ResourceManager.GetString("None", Culture);

        public static string SAM_ActionsListForActivate => ResourceManager.GetString("SAM_ActionsListForActivate", Culture);

        public static string SAM_ActionsListForDeactivate => ResourceManager.GetString("SAM_ActionsListForDeactivate", Culture);

        public static string SAM_ActionsListForStartGracePeriod => ResourceManager.GetString("SAM_ActionsListForStartGracePeriod", Culture);

        public static string SAM_ActionsListForViewGraceDetails => ResourceManager.GetString("SAM_ActionsListForViewGraceDetails", Culture);

        public static string SAM_ActionsListForViewHistory => ResourceManager.GetString("SAM_ActionsListForViewHistory", Culture);

        public static string SAM_ActivateOfflineDialogTitle => ResourceManager.GetString("SAM_ActivateOfflineDialogTitle", Culture);

        public static string SAM_ActivateOfflineLicenseDialogContent => ResourceManager.GetString("SAM_ActivateOfflineLicenseDialogContent", Culture);

        public static string SAM_ActivateProductDialogContent1 => ResourceManager.GetString("SAM_ActivateProductDialogContent1", Culture);

        public static string SAM_Activation_FeatureNameWithMaxCount => ResourceManager.GetString("SAM_Activation_FeatureNameWithMaxCount", Culture);

        public static string SAM_Activation_MaxCountEqualsLicensedQty_InitialLicensedQtyLess => ResourceManager.GetString("SAM_Activation_MaxCountEqualsLicensedQty_InitialLicensedQtyLess", Culture);

        public static string SAM_Activation_MaxCountGreaterLicensedQty_IntialLicensedQtyLess => ResourceManager.GetString("SAM_Activation_MaxCountGreaterLicensedQty_IntialLicensedQtyLess", Culture);

        public static string SAM_Activation_MaxCountGreaterLicensedQty_IntiialLicensedQtyAtMax => ResourceManager.GetString("SAM_Activation_MaxCountGreaterLicensedQty_IntiialLicensedQtyAtMax", Culture);

        public static string SAM_Activation_SuccessfulMessage => ResourceManager.GetString("SAM_Activation_SuccessfulMessage", Culture);

        public static string SAM_Activation_UsedConnectedCountAndLicensedCount => ResourceManager.GetString("SAM_Activation_UsedConnectedCountAndLicensedCount", Culture);

        public static string SAM_ActivationFile_MismatchOnLockCode => ResourceManager.GetString("SAM_ActivationFile_MismatchOnLockCode", Culture);

        public static string SAM_Button_Download_Disabled_ToolTip_InProgressState => ResourceManager.GetString("SAM_Button_Download_Disabled_ToolTip_InProgressState", Culture);

        public static string SAM_Button_Download_Disabled_ToolTip_PausedState => ResourceManager.GetString("SAM_Button_Download_Disabled_ToolTip_PausedState", Culture);

        public static string SAM_CLCNOT_RUNNING => ResourceManager.GetString("SAM_CLCNOT_RUNNING", Culture);

        public static string SAM_Connection_Error_Message => ResourceManager.GetString("SAM_Connection_Error_Message", Culture);

        public static string SAM_CREATE_LICENSE_RELEASE_FILE_DIRECTORY_NOT_FOUND => ResourceManager.GetString("SAM_CREATE_LICENSE_RELEASE_FILE_DIRECTORY_NOT_FOUND", Culture);

        public static string SAM_CREATE_LICENSE_RELEASE_FILE_IOEXCEPTION => ResourceManager.GetString("SAM_CREATE_LICENSE_RELEASE_FILE_IOEXCEPTION", Culture);

        public static string SAM_CREATE_LICENSE_RELEASE_FILE_SECURITYEXCEPTION => ResourceManager.GetString("SAM_CREATE_LICENSE_RELEASE_FILE_SECURITYEXCEPTION", Culture);

        public static string SAM_CUSTOM_ONLINE_LICENSING_CUSTOM_OPTION_ALREADY_EXISTS => ResourceManager.GetString("SAM_CUSTOM_ONLINE_LICENSING_CUSTOM_OPTION_ALREADY_EXISTS", Culture);

        public static string SAM_CUSTOM_ONLINE_LICENSING_OPTION_BAD_FILE => ResourceManager.GetString("SAM_CUSTOM_ONLINE_LICENSING_OPTION_BAD_FILE", Culture);

        public static string SAM_CUSTOM_ONLINE_LICENSING_STANDARD_OPTION_ALREADY_EXISTS => ResourceManager.GetString("SAM_CUSTOM_ONLINE_LICENSING_STANDARD_OPTION_ALREADY_EXISTS", Culture);

        public static string SAM_DataGridHeader_Action => ResourceManager.GetString("SAM_DataGridHeader_Action", Culture);

        public static string SAM_DataGridHeader_ActivationDate => ResourceManager.GetString("SAM_DataGridHeader_ActivationDate", Culture);

        public static string SAM_DataGridHeader_ActivationMethod => ResourceManager.GetString("SAM_DataGridHeader_ActivationMethod", Culture);

        public static string SAM_DataGridHeader_AID => ResourceManager.GetString("SAM_DataGridHeader_AID", Culture);

        public static string SAM_DataGridHeader_DateTime => ResourceManager.GetString("SAM_DataGridHeader_DateTime", Culture);

        public static string SAM_DataGridHeader_DeactivationDate => ResourceManager.GetString("SAM_DataGridHeader_DeactivationDate", Culture);

        public static string SAM_DataGridHeader_DeactivationMethod => ResourceManager.GetString("SAM_DataGridHeader_DeactivationMethod", Culture);

        public static string SAM_DataGridHeader_EnvironmentId => ResourceManager.GetString("SAM_DataGridHeader_EnvironmentId", Culture);

        public static string SAM_DataGridHeader_ExpirationDate => ResourceManager.GetString("SAM_DataGridHeader_ExpirationDate", Culture);

        public static string SAM_DataGridHeader_Feature => ResourceManager.GetString("SAM_DataGridHeader_Feature", Culture);

        public static string SAM_DataGridHeader_Group => ResourceManager.GetString("SAM_DataGridHeader_Group", Culture);

        public static string SAM_DataGridHeader_GroupItemIndex => ResourceManager.GetString("SAM_DataGridHeader_GroupItemIndex", Culture);

        public static string SAM_DataGridHeader_OrderRequest => ResourceManager.GetString("SAM_DataGridHeader_OrderRequest", Culture);

        public static string SAM_DataGridHeader_ProductCode => ResourceManager.GetString("SAM_DataGridHeader_ProductCode", Culture);

        public static string SAM_DataGridHeader_ProductKey => ResourceManager.GetString("SAM_DataGridHeader_ProductKey", Culture);

        public static string SAM_DataGridHeader_RID => ResourceManager.GetString("SAM_DataGridHeader_RID", Culture);

        public static string SAM_DataGridHeader_Source => ResourceManager.GetString("SAM_DataGridHeader_Source", Culture);

        public static string SAM_DataGridHeaderForExpires => ResourceManager.GetString("SAM_DataGridHeaderForExpires", Culture);

        public static string SAM_DataGridHeaderForExpiringSoon => ResourceManager.GetString("SAM_DataGridHeaderForExpiringSoon", Culture);

        public static string SAM_DataGridHeaderForFeatureName => ResourceManager.GetString("SAM_DataGridHeaderForFeatureName", Culture);

        public static string SAM_DataGridHeaderForFeatures => ResourceManager.GetString("SAM_DataGridHeaderForFeatures", Culture);

        public static string SAM_DataGridHeaderForLicenseType => ResourceManager.GetString("SAM_DataGridHeaderForLicenseType", Culture);

        public static string SAM_DataGridHeaderForProduct => ResourceManager.GetString("SAM_DataGridHeaderForProduct", Culture);

        public static string SAM_DataGridHeaderForStatus => ResourceManager.GetString("SAM_DataGridHeaderForStatus", Culture);

        public static string SAM_DataGridHeaderForVersion => ResourceManager.GetString("SAM_DataGridHeaderForVersion", Culture);

        public static string SAM_DeactivateOffineDialogContent_DeactivationSuccessfull => ResourceManager.GetString("SAM_DeactivateOffineDialogContent_DeactivationSuccessfull", Culture);

        public static string SAM_DeactivateOfflineDialogContent => ResourceManager.GetString("SAM_DeactivateOfflineDialogContent", Culture);

        public static string SAM_DeactivateOnlineDialogContent1_New => ResourceManager.GetString("SAM_DeactivateOnlineDialogContent1_New", Culture);

        public static string SAM_DOWNLOAD_NO_FREE_SPACE_FOUND_ON_DRIVE => ResourceManager.GetString("SAM_DOWNLOAD_NO_FREE_SPACE_FOUND_ON_DRIVE", Culture);

        public static string SAM_DOWNLOAD_RETRIEVING => ResourceManager.GetString("SAM_DOWNLOAD_RETRIEVING", Culture);

        public static string SAM_EXCEPTION_TITLE => ResourceManager.GetString("SAM_EXCEPTION_TITLE", Culture);

        public static string SAM_EXPORT_HISTORY_DIRECTORY_NOT_FOUND => ResourceManager.GetString("SAM_EXPORT_HISTORY_DIRECTORY_NOT_FOUND", Culture);

        public static string SAM_EXPORT_HISTORY_IOEXCEPTION => ResourceManager.GetString("SAM_EXPORT_HISTORY_IOEXCEPTION", Culture);

        public static string SAM_EXPORT_HISTORY_SECURITYEXCEPTION => ResourceManager.GetString("SAM_EXPORT_HISTORY_SECURITYEXCEPTION", Culture);

        public static string SAM_EXPORT_HISTORY_UNKNOWN_ERROR => ResourceManager.GetString("SAM_EXPORT_HISTORY_UNKNOWN_ERROR", Culture);

        public static string SAM_EXPORT_LICENSE_DETAILS_DIRECTORY_NOT_FOUND => ResourceManager.GetString("SAM_EXPORT_LICENSE_DETAILS_DIRECTORY_NOT_FOUND", Culture);

        public static string SAM_EXPORT_LICENSE_DETAILS_IOEXCEPTION => ResourceManager.GetString("SAM_EXPORT_LICENSE_DETAILS_IOEXCEPTION", Culture);

        public static string SAM_EXPORT_LICENSE_DETAILS_SECURITYEXCEPTION => ResourceManager.GetString("SAM_EXPORT_LICENSE_DETAILS_SECURITYEXCEPTION", Culture);

        public static string SAM_EXPORT_LICENSE_DETAILS_UNKNOWN_ERROR => ResourceManager.GetString("SAM_EXPORT_LICENSE_DETAILS_UNKNOWN_ERROR", Culture);

        public static string SAM_FilterOption_All => ResourceManager.GetString("SAM_FilterOption_All", Culture);

        public static string SAM_GenericProductName_AddLicenseButton => ResourceManager.GetString("SAM_GenericProductName_AddLicenseButton", Culture);

        public static string SAM_GraceResponseListDialog_Success => ResourceManager.GetString("SAM_GraceResponseListDialog_Success", Culture);

        public static string SAM_GraceResponseListDialog_UnSuccess => ResourceManager.GetString("SAM_GraceResponseListDialog_UnSuccess", Culture);

        public static string SAM_Help_CulturedFileNotFound => ResourceManager.GetString("SAM_Help_CulturedFileNotFound", Culture);

        public static string SAM_Help_FileNotFoundDialogTitle => ResourceManager.GetString("SAM_Help_FileNotFoundDialogTitle", Culture);

        public static string SAM_Help_FileNotFoundMessage => ResourceManager.GetString("SAM_Help_FileNotFoundMessage", Culture);

        public static string SAM_Help_ViewerNotFoundMessage => ResourceManager.GetString("SAM_Help_ViewerNotFoundMessage", Culture);

        public static string SAM_InstallerLaunchFailed => ResourceManager.GetString("SAM_InstallerLaunchFailed", Culture);

        public static string SAM_Internal_Error => ResourceManager.GetString("SAM_Internal_Error", Culture);

        public static string SAM_InvalidPropertyName => ResourceManager.GetString("SAM_InvalidPropertyName", Culture);

        public static string SAM_LANGUAGE_RESET_MESSAGE => ResourceManager.GetString("SAM_LANGUAGE_RESET_MESSAGE", Culture);

        public static string SAM_LanguageResetWarningHeaderText => ResourceManager.GetString("SAM_LanguageResetWarningHeaderText", Culture);

        public static string SAM_LicenseDetails_Export_Time => ResourceManager.GetString("SAM_LicenseDetails_Export_Time", Culture);

        public static string SAM_LicenseDetailsGroup_Active => ResourceManager.GetString("SAM_LicenseDetailsGroup_Active", Culture);

        public static string SAM_LicenseDetailsGroup_Deactivated => ResourceManager.GetString("SAM_LicenseDetailsGroup_Deactivated", Culture);

        public static string SAM_LicenseDetailsGroup_Expired => ResourceManager.GetString("SAM_LicenseDetailsGroup_Expired", Culture);

        public static string SAM_LicenseDetailsOpenTime => ResourceManager.GetString("SAM_LicenseDetailsOpenTime", Culture);

        public static string SAM_LICENSERELEASEFILE_CREATE_FAILED => ResourceManager.GetString("SAM_LICENSERELEASEFILE_CREATE_FAILED", Culture);

        public static string SAM_LICENSERELEASEFILE_CREATE_FAILED_TITLE => ResourceManager.GetString("SAM_LICENSERELEASEFILE_CREATE_FAILED_TITLE", Culture);

        public static string SAM_MachineTag_Blank_Message => ResourceManager.GetString("SAM_MachineTag_Blank_Message", Culture);

        public static string SAM_MarketingHighlight_Failed_To_Load_Information => ResourceManager.GetString("SAM_MarketingHighlight_Failed_To_Load_Information", Culture);

        public static string SAM_MarketingHighlight_Invalid_Content => ResourceManager.GetString("SAM_MarketingHighlight_Invalid_Content", Culture);

        public static string SAM_MarketingHighlight_Network_Issue => ResourceManager.GetString("SAM_MarketingHighlight_Network_Issue", Culture);

        public static string SAM_MessageTagDialog_Last_Update_Content => ResourceManager.GetString("SAM_MessageTagDialog_Last_Update_Content", Culture);

        public static string SAM_MultipleActivationSuccessfulMessage => ResourceManager.GetString("SAM_MultipleActivationSuccessfulMessage", Culture);

        public static string Sam_NA_TextMessage => ResourceManager.GetString("Sam_NA_TextMessage", Culture);

        public static string SAM_OF_StringText => ResourceManager.GetString("SAM_OF_StringText", Culture);

        public static string SAM_OFFLINE_LICENSE_START_DATE_NOT_REACHED => ResourceManager.GetString("SAM_OFFLINE_LICENSE_START_DATE_NOT_REACHED", Culture);

        public static string SAM_ONLINE_LICENSE_START_DATE_NOT_REACHED => ResourceManager.GetString("SAM_ONLINE_LICENSE_START_DATE_NOT_REACHED", Culture);

        public static string SAM_OnlineActicationDialogContent1 => ResourceManager.GetString("SAM_OnlineActicationDialogContent1", Culture);

        public static string SAM_OnlineDeactivationNotificationDialogContent => ResourceManager.GetString("SAM_OnlineDeactivationNotificationDialogContent", Culture);

        public static string SAM_OnlineDeactivationNotificationDialogTitle => ResourceManager.GetString("SAM_OnlineDeactivationNotificationDialogTitle", Culture);

        public static string SAM_ProductKey_Blank_Message => ResourceManager.GetString("SAM_ProductKey_Blank_Message", Culture);

        public static string SAM_ProductKey_Invalid_Message => ResourceManager.GetString("SAM_ProductKey_Invalid_Message", Culture);

        public static string SAM_ProxyDialogPasswordEmptyMessage => ResourceManager.GetString("SAM_ProxyDialogPasswordEmptyMessage", Culture);

        public static string SAM_ProxyDialogUserNameEmptyMessage => ResourceManager.GetString("SAM_ProxyDialogUserNameEmptyMessage", Culture);

        public static string SAM_SettingsDialogEnterProxyDetails => ResourceManager.GetString("SAM_SettingsDialogEnterProxyDetails", Culture);

        public static string SAM_SettingsSaveErrorMessage => ResourceManager.GetString("SAM_SettingsSaveErrorMessage", Culture);

        public static string SAM_SOFTWARE_TERMS_FILE_NOT_FOUND_DIALOG_TITLE => ResourceManager.GetString("SAM_SOFTWARE_TERMS_FILE_NOT_FOUND_DIALOG_TITLE", Culture);

        public static string SAM_SOFTWARE_TERMS_FILE_NOT_FOUND_MESSAGE => ResourceManager.GetString("SAM_SOFTWARE_TERMS_FILE_NOT_FOUND_MESSAGE", Culture);

        public static string SAM_SOFTWARE_TERMS_VIEWER_NOT_FOUND_MESSAGE => ResourceManager.GetString("SAM_SOFTWARE_TERMS_VIEWER_NOT_FOUND_MESSAGE", Culture);

        public static string SAM_TabHeader_Licenses => ResourceManager.GetString("SAM_TabHeader_Licenses", Culture);

        public static string SAM_ToolTipForActivateWhenEnabled => ResourceManager.GetString("SAM_ToolTipForActivateWhenEnabled", Culture);

        public static string SAM_ToolTipForDeactiveWhenDisabled => ResourceManager.GetString("SAM_ToolTipForDeactiveWhenDisabled", Culture);

        public static string SAM_ToolTipForDeactiveWhenEnabled => ResourceManager.GetString("SAM_ToolTipForDeactiveWhenEnabled", Culture);

        public static string SAM_ToolTipForGraceViewDetailsWhenEnabled => ResourceManager.GetString("SAM_ToolTipForGraceViewDetailsWhenEnabled", Culture);

        public static string SAM_ToolTipForGraceWhenDisabled => ResourceManager.GetString("SAM_ToolTipForGraceWhenDisabled", Culture);

        public static string SAM_ToolTipForGraceWhenEnabled => ResourceManager.GetString("SAM_ToolTipForGraceWhenEnabled", Culture);

        public static string SAM_ToolTipForHistoryWhenEnabled => ResourceManager.GetString("SAM_ToolTipForHistoryWhenEnabled", Culture);

        public static string SAM_UPDATESERVICENOT_RUNNING => ResourceManager.GetString("SAM_UPDATESERVICENOT_RUNNING", Culture);

        public static string SAM_USERMSG_ACTIVATE_ENTITLEMENT_VALIDITY_PERIOD_EXPIRED => ResourceManager.GetString("SAM_USERMSG_ACTIVATE_ENTITLEMENT_VALIDITY_PERIOD_EXPIRED", Culture);

        public static string SAM_USERMSG_ACTIVATE_NOMORE_ACTIVATIONS_ALLOWED => ResourceManager.GetString("SAM_USERMSG_ACTIVATE_NOMORE_ACTIVATIONS_ALLOWED", Culture);

        public static string SAM_USERMSG_ACTIVATE_OFFLINE_ENTITLEMENT_VALIDITY_PERIOD_EXPIRED => ResourceManager.GetString("SAM_USERMSG_ACTIVATE_OFFLINE_ENTITLEMENT_VALIDITY_PERIOD_EXPIRED", Culture);

        public static string SAM_USERMSG_ACTIVATE_OFFLINE_LICENSE_REVOKED_EARLIER => ResourceManager.GetString("SAM_USERMSG_ACTIVATE_OFFLINE_LICENSE_REVOKED_EARLIER", Culture);

        public static string SAM_USERMSG_ACTIVATE_ONLINE_LICENSE_REVOKED_EARLIER => ResourceManager.GetString("SAM_USERMSG_ACTIVATE_ONLINE_LICENSE_REVOKED_EARLIER", Culture);

        public static string SAM_USERMSG_ACTIVATE_PKEY_INVALID => ResourceManager.GetString("SAM_USERMSG_ACTIVATE_PKEY_INVALID", Culture);

        public static string SAM_USERMSG_ACTIVATE_PKEY_MISMATCH => ResourceManager.GetString("SAM_USERMSG_ACTIVATE_PKEY_MISMATCH", Culture);

        public static string SAM_USERMSG_CHARACTER_REMAINING => ResourceManager.GetString("SAM_USERMSG_CHARACTER_REMAINING", Culture);

        public static string SAM_USERMSG_DEACTIVATE_AID_MISMATCH => ResourceManager.GetString("SAM_USERMSG_DEACTIVATE_AID_MISMATCH", Culture);

        public static string SAM_USERMSG_DEACTIVATE_LOCKCODE_MISMATCH => ResourceManager.GetString("SAM_USERMSG_DEACTIVATE_LOCKCODE_MISMATCH", Culture);

        public static string SAM_USERMSG_MACHINE_TAG_INVALID => ResourceManager.GetString("SAM_USERMSG_MACHINE_TAG_INVALID", Culture);

        public static string SAM_USERMSG_MACHINE_TAG_LAST_UPDATE_TIME_UNAVAILABLE => ResourceManager.GetString("SAM_USERMSG_MACHINE_TAG_LAST_UPDATE_TIME_UNAVAILABLE", Culture);

        public static string SAM_USERMSG_MACHINE_TAG_NOT_FOUND => ResourceManager.GetString("SAM_USERMSG_MACHINE_TAG_NOT_FOUND", Culture);

        public static string SAM_USERMSG_MACHINE_TAG_PASTE_FAILED => ResourceManager.GetString("SAM_USERMSG_MACHINE_TAG_PASTE_FAILED", Culture);

        public static string SAM_USERMSG_NO_INTERNET_CONNECTION => ResourceManager.GetString("SAM_USERMSG_NO_INTERNET_CONNECTION", Culture);

        public static string SAM_USERMSG_REVOKE_NOT_ALLOWED => ResourceManager.GetString("SAM_USERMSG_REVOKE_NOT_ALLOWED", Culture);

        public static string SAM_USERMSG_SEVENZIP_EXE_NOT_EXIST => ResourceManager.GetString("SAM_USERMSG_SEVENZIP_EXE_NOT_EXIST", Culture);

        public static string SAM_USERMSG_START_GRACE_LICENSE_EXHAUSTED_WARNING => ResourceManager.GetString("SAM_USERMSG_START_GRACE_LICENSE_EXHAUSTED_WARNING", Culture);

        public static string SAM_USERMSG_START_GRACE_LICENSE_INVALID_ERROR => ResourceManager.GetString("SAM_USERMSG_START_GRACE_LICENSE_INVALID_ERROR", Culture);

        public static string SAM_USERMSG_START_GRACE_LICENSE_MISMATCH_ERROR => ResourceManager.GetString("SAM_USERMSG_START_GRACE_LICENSE_MISMATCH_ERROR", Culture);

        public static string SAM_USERMSG_SWM_CONNECTION_TIMEOUT => ResourceManager.GetString("SAM_USERMSG_SWM_CONNECTION_TIMEOUT", Culture);

        public static string SAM_USERMSG_SWM_SERVER_ERROR => ResourceManager.GetString("SAM_USERMSG_SWM_SERVER_ERROR", Culture);

        public static string SAM_USERMSG_UNABLE_TO_CONNECT_LICENSE_PORTAL => ResourceManager.GetString("SAM_USERMSG_UNABLE_TO_CONNECT_LICENSE_PORTAL", Culture);

        public static string SAM_USERMSG_UNEXPECTED_PROCESS_ERROR => ResourceManager.GetString("SAM_USERMSG_UNEXPECTED_PROCESS_ERROR", Culture);

        public static string SAM_USRMSG_PROXY_CREDENTIALS_ERROR => ResourceManager.GetString("SAM_USRMSG_PROXY_CREDENTIALS_ERROR", Culture);

        public static string SAM_USRMSG_PROXY_SERVER_ERROR => ResourceManager.GetString("SAM_USRMSG_PROXY_SERVER_ERROR", Culture);

        public static string SAM_ValidationMsgActivateionFileReadError => ResourceManager.GetString("SAM_ValidationMsgActivateionFileReadError", Culture);

        public static string SAM_ValidationMsgDeactivationFileReadError => ResourceManager.GetString("SAM_ValidationMsgDeactivationFileReadError", Culture);

        public static string SAM_ValidationMsgFilePathBlank => ResourceManager.GetString("SAM_ValidationMsgFilePathBlank", Culture);

        public static string SAM_ValidationMsgFilePathInvalid => ResourceManager.GetString("SAM_ValidationMsgFilePathInvalid", Culture);

        public static string SAM_ValidationMsgInvalidActivationFileContent => ResourceManager.GetString("SAM_ValidationMsgInvalidActivationFileContent", Culture);

        public static string SAM_ValidationMsgInvalidActivationFileExtension => ResourceManager.GetString("SAM_ValidationMsgInvalidActivationFileExtension", Culture);

        public static string SAM_ValidationMsgInvalidDectivationFileContent => ResourceManager.GetString("SAM_ValidationMsgInvalidDectivationFileContent", Culture);

        public static string SAM_ValidationMsgOfflineActivationNotMatchFeatureError => ResourceManager.GetString("SAM_ValidationMsgOfflineActivationNotMatchFeatureError", Culture);

        public static string SAM_ValidationMsgOfflineDeactivationNotMatchFeatureError => ResourceManager.GetString("SAM_ValidationMsgOfflineDeactivationNotMatchFeatureError", Culture);

        public static string SAM_ValidationMsgStringBlank => ResourceManager.GetString("SAM_ValidationMsgStringBlank", Culture);

        public static string SAM_ValidationMsgStringInvalid => ResourceManager.GetString("SAM_ValidationMsgStringInvalid", Culture);

        public static string SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION => ResourceManager.GetString("SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION", Culture);

        public static string SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION_FAILED => ResourceManager.GetString("SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION_FAILED", Culture);

        public static string SAM_WINDOW_TITLE_PROXY_CREDENTIALS_ERROR => ResourceManager.GetString("SAM_WINDOW_TITLE_PROXY_CREDENTIALS_ERROR", Culture);

        public static string SAM_WindowDialogTitleForUnlicensedFeature => ResourceManager.GetString("SAM_WindowDialogTitleForUnlicensedFeature", Culture);

        public static string SAM_WindowTitle_MachineTag_Paste_Failed => ResourceManager.GetString("SAM_WindowTitle_MachineTag_Paste_Failed", Culture);

        public static string SAM_WindowTitle_Save_Failed => ResourceManager.GetString("SAM_WindowTitle_Save_Failed", Culture);

        public static string SAM_WindowTitleForActivateSuccessfulNotification => ResourceManager.GetString("SAM_WindowTitleForActivateSuccessfulNotification", Culture);

        public static string SAM_WindowTitleForActivationError => ResourceManager.GetString("SAM_WindowTitleForActivationError", Culture);

        public static string SAM_WindowTitleForActivationIncomplete => ResourceManager.GetString("SAM_WindowTitleForActivationIncomplete", Culture);

        public static string SAM_WindowTitleForConnectionError => ResourceManager.GetString("SAM_WindowTitleForConnectionError", Culture);

        public static string SAM_WindowTitleForDeactivateOffline => ResourceManager.GetString("SAM_WindowTitleForDeactivateOffline", Culture);

        public static string SAM_WindowTitleForDeactivateSuccessfulNotification => ResourceManager.GetString("SAM_WindowTitleForDeactivateSuccessfulNotification", Culture);

        public static string SAM_WindowTitleForFileRemoved => ResourceManager.GetString("SAM_WindowTitleForFileRemoved", Culture);

        public static string SAM_WindowTitleForFileRemoved_Content => ResourceManager.GetString("SAM_WindowTitleForFileRemoved_Content", Culture);

        public static string SAM_WindowTitleForGenericError => ResourceManager.GetString("SAM_WindowTitleForGenericError", Culture);

        public static string SAM_WindowTitleForMachineTagSaveError => ResourceManager.GetString("SAM_WindowTitleForMachineTagSaveError", Culture);

        public static string SAM_ZipExtractionFailed => ResourceManager.GetString("SAM_ZipExtractionFailed", Culture);

        public static string tech => ResourceManager.GetString("tech", Culture);

        public static string Unlicensed => ResourceManager.GetString("Unlicensed", Culture);

        public static string UPDATE_API_INTERNAL_SERVER_ERROR => ResourceManager.GetString("UPDATE_API_INTERNAL_SERVER_ERROR", Culture);
    }
}
