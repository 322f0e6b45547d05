using System;
using System.Xml;

namespace Evvedor.Ui.Constants
{
    /// <summary>
    /// This class holds app constants
    /// </summary>
    public static class SamConstants
    {
        #region Fields and Properties

        /// <summary>
        /// Licensing portal location, this is a default value of online licensing options - host
        ///</summary>
        public const string LicensingPortalDefaultAddress = "https://software.fabrikam.example/licenseportal/#/login";

        #region Html Help pages url

        /// <summary>
        /// Provides web url for Information message when a product requires license for updatation,when the
        /// license is not activated or grace is not expired.
        /// Covers Requires License, Grace Expired, Not Activated
        /// </summary>
        public const string LicenseRequiredUrl =
            "https://www.fabrikam.example/buildings/campaign/product-upgrade";

        #endregion

        #region Ping Address

        /// <summary>
        /// This variable will hold the event ping address
        /// </summary>
        public const string PingAddress = "https://www.google.com/";

        #endregion

        #region Software Terms Version

        /// <summary>
        /// This property contains the URL to web archive version of the terms and conditions
        /// </summary>
        public const string SoftwareTermsWebsiteAddress = "http://www.fabrikam.example/buildings/legal/digital";

        #endregion

        #region Licensing Portal Address

        /// <summary>
        /// Licensing portal URL to load in browser window
        /// </summary>
        public static string LicensingPortalAddress { get; set; }

        #endregion

        #region Help File

        /// <summary>
        /// This property provides culture settings file name
        /// </summary>
        public const string CultureSettingsFileName = "CultureSettings.xml";

        /// <summary>
        /// This property provides Root element of CultureSetting.xml
        /// </summary>
        public const string CultureSettingsXmlRootTagName = "AppSettings";

        /// <summary>
        ///  Xml tag name
        /// </summary>
        public const string AcceptedSoftwareTermsVersionXmlTagName = "AcceptedSoftwareTermsVersion";

        /// <summary>
        /// This property provides pdf help file name
        /// </summary>
        public const string HelpFileName = "12012389.pdf";

        /// <summary>
        ///  Xml tag name
        /// </summary>
        public const string UserCultureXmlTagName = "UserCulture";

        /// <summary>
        /// App config key
        /// </summary>
        public const string SoftwareTermsVersionKey = "SoftwareTermsVersion";

        #endregion

        /// <summary>
        /// Default culture
        /// </summary>
        public const string DefaultCulture = "en-US";

        /// <summary>
        /// Despite the name, the C# literal "\\" is one backslash; it joins the folder and file
        /// name in the culture settings path.
        /// </summary>
        public const string DoubleBackSlashOperator = "\\";

        #region Data

        /// <summary>
        ///  Offline license string  Minimum
        /// </summary>
        public const int OfflineLicenseStringMinimumLength = 150;

        /// <summary>
        ///  Offline license string  Maximum
        /// </summary>
        public const int OfflineLicenseStringMaximumLength = 5000;

        /// <summary>
        /// Clc offline permission ticket Maximum
        /// </summary>
        public const int OfflinePermissionTicketMaximumLength = 15000;

        /// <summary>
        /// License details file date format
        /// </summary>
        public const string LicenseDetailsFileDateFormat = "yymmddhhmmss";

        /// <summary>
        /// License Release File Initial
        /// </summary>
        public const string LicenseReleaseFileInitial = "LR-";

        /// <summary>
        /// License Release File String Separator
        /// </summary>
        public const string LicenseReleaseFileStringSeparator = "-";

        /// <summary>
        /// License Release File Date Format
        /// </summary>
        public const string LicenseReleaseFileDateFormat = "yymmddhhmmss";

        /// <summary>
        /// License Release File Extension
        /// </summary>
        public const string LicenseReleaseFileExtension = ".txt";

        /// <summary>
        /// Default Proxy Port No
        /// </summary>
        public const string DefaultProxyPortNumber = "80";

        /// <summary>
        /// None connection option guid
        /// </summary>
        public const string NoneConnectionOptionGuid = "0";

        /// <summary>
        /// License history file name
        /// </summary>
        public const string LicenseHistoryDefaultFileName = "LicenseHistory";

        /// <summary>
        /// Date format
        /// </summary>
        public const string DateFormat = "yyyy-MMM-dd";

        /// <summary>
        /// Software Expiration Date format with Month spelled out
        /// </summary>
        public const string DateFormatFullMonth = "yyyy-MMMM-dd";

        /// <summary>
        /// 24-hour clock with seconds, for example 14:05:09.
        /// </summary>
        public const string SystemTimePattern = "HH:mm:ss";

        /// <summary>
        /// Date, Month format
        /// </summary>
        public const string DateMonthFormat = "MMM";

        #endregion

        #region Config Settings

        /// <summary>
        /// Compatiblity
        /// </summary>
        public const string DownloadSegmentsKey = "DownloadSegments";

        /// <summary>
        /// Compatiblity
        /// </summary>
        public const string ExpiringSoonFlagDayKey = "ExpiringSoonFlagDay";

        /// <summary>
        /// Filename separator
        /// </summary>
        public const string FileNameSeparator = " ";

        /// <summary>
        /// Comma separator
        /// </summary>
        public const string CommaSeparator = ", ";

        /// <summary>
        /// Manage proxy credential key
        /// </summary>
        public const string proxyCredentialManagerKey = "SMProxyCredentials";

        #endregion

        #endregion

        #region Exception Message

        /// <summary>
        /// No UserCultures Tag found
        /// </summary>
        public const string UserCulturesTagNotFoundExMessage = "UserCultures Tag Not Found";

        /// <summary>
        /// UserCulture Tag Not Found Exception
        /// </summary>
        public const string UserCultureTagNotFoundExMessage = "UserCulture Tag Not Found";

        /// <summary>
        /// Null resource file error message
        /// </summary>
        public const string NoResourceFileFound = "No resource file available.";

        /// <summary>
        /// Invalid resource culture warning message
        /// </summary>
        public const string NoResourceFileInvalidCulture =
            "No resource found for the selected culture {0}";

        /// <summary>
        /// Language pack identification error
        /// </summary>
        public const string GetInstalledLanguagesError =
            "Exception while identifying the directory for the language files.";

        /// <summary>
        /// Language read pack error
        /// </summary>
        public const string ReadDirectoriesError = "Exception while reading the directories for the language files.";

        /// <summary>
        ///  This property provides clc error message
        /// </summary>
        public const string ClcApiError =
            "Exception occurred on CLC call, response code {0} received for {1}.";

        /// <summary>
        /// This property provides software term accepted log message
        /// </summary>
        public const string SoftwareTermAcceptedLogMessage =
            "{0} accepted the Software Terms ({1})";

        /// <summary>
        /// This property provides software term declined log message
        /// </summary>
        public const string SoftwareTermDeclinedLogMessage =
            "{0} declined the Software Terms ({1})";

        /// <summary>
        /// This property provides log message displaying root element mismatch in
        /// culture setting file 
        /// </summary>
        public const string RootElementMismatchedInCultureSettingFileLogMessage =
            "Root element ({0}) is mismatched in {1}.";

        /// <summary>
        /// This property provides log message displaying root element missing in
        /// culture setting file 
        /// </summary>
        public const string RootElementMissingInCultureSettingFileLogMessage =
            "Root element ({0}) is missing in {1}.";

        /// <summary>
        /// This property provides xml exception message for missing root element
        /// </summary>
        public const string RootElementMissingXmlExceptionMessage = "Root element is missing.";

        #endregion

        #region Logging

        /// <summary>
        /// This property provides end method log message for background refresh (success result)
        /// </summary>
        public const string BackgroundRefreshSuccess = "Background refresh completed successfully.";

        /// <summary>
        /// This property provides end method log message for background refresh (error result)
        /// </summary>
        public const string BackgroundRefreshError = "Background refresh failed with error";

        /// <summary>
        /// This property provides start method log message for background refresh
        /// </summary>
        public const string BackgroundRefreshStarting = "Starting background refresh";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string MainViewModelOpenHelpWindow = "MainViewModel.OpenHelpWindow";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingAcceptedSoftwareTermsVersion =
            "CultureSetting.AcceptedSoftwareTermsVersion";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingValidateUserCulture = "CultureSetting.ValidateUserCulture";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingShowInvalidCultureWarning =
            "CultureSetting.ShowInvalidCultureWarning";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingSave = "CultureSetting.Save";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingGetAllLanguage = "CultureSetting.GetAllLanguage";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingLoadLangSettings = "CultureSetting.LoadLangSettings";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingLoadFile = "CultureSetting.LoadFile";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingCreateCultureSettings =
            "CultureSetting.CreateCultureSettings";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingDeleteCultureSettingsFile =
            "CultureSetting.DeleteCultureSettingsFile";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string LicenseInventoryViewModelIsOnlineLicensingEnabled =
            "LicenseInventoryViewModel.IsOnlineLicensingEnabled";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string SettingDialogViewModelGetAllOnlineLicensingOptions =
            "SettingDialogViewModel.GetAllOnlineLicensingOptions";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string SettingDialogViewModelSaveOnlineLicensingOptions =
            "SettingDialogViewModel.SaveOnlineLicensingOptions";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string SettingDialogViewModelReadCustomOnlineLicensingFileContent =
            "SettingDialogViewModel.ReadCustomOnlineLicensingFileContent";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string SettingDialogViewModelReadConnectionOptionFromFileContent =
            "SettingDialogViewModel.ReadConnectionOptionFromFileContent";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string CultureSettingUpdateAcceptedSoftwareTermsVersionByUser =
            "CultureSetting.UpdateAcceptedSoftwareTermsVersionByUser";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string PdfHelperFindExecutable = "PdfHelper.FindExecutable";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string PdfHelperGetHelpFilePath = "PdfHelper.GetHelpFilePath";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string PdfHelperOpenHelpFile = "PdfHelper.OpenHelpFile";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string PdfHelperOpenTermsAndConditionFile =
            "PdfHelper.OpenTermsAndConditionFile";

        /// <summary>
        /// Pdf helper method name
        /// </summary>
        public const string PdfHelperGetTermsAndConditionFilePath =
            "PdfHelper.GetTermsAndConditionFilePath";

        /// <summary>
        /// Terms and condition filename
        /// </summary>
        public const string SoftwareTermsFileName = "Resources/Fabrikam Software Terms.pdf";

        /// <summary>
        /// Method name
        /// </summary>
        public const string MainViewModelOpenTermsAndConditionWindow =
            "MainViewModel.OpenTermsAndConditionWindow";

        /// <summary>
        /// Application title
        /// </summary>
        public const string ApplicationTitle = "Software Manager";

        /// <summary>
        /// License Portal title
        /// </summary>
        public const string LicensePortalTitle = "License Portal";

        /// <summary>
        /// Getlicenses query
        /// </summary>
        public const string LicenseInventoryGetLicenses = "LicenseInventoryViewModel.GetLicenses ";

        /// <summary>
        /// License Inventory viewmodel event message: Method GetAllLicenses
        /// </summary>
        public const string GetAllLicenses = "GetAllLicenses";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string GetInstalledLanguages = "LanguageHelper.GetInstalledLanguages";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string ReadDirectories = "LanguageHelper.ReadDirectories";

        /// <summary>
        /// Getlicenses history
        /// </summary>
        public const string GetLicenseHistory = "LicenseHistoryDialogViewModel.GetLicenseHistory";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string GetAllLicenseDetailsEventId =
            "LicenseDetailsDialogViewModel.GetAllLicenseDetails";

        /// <summary>
        /// Activate offline method name
        /// </summary>
        public const string ActivateOffline = "OfflineLicensingDialogViewModel.ActivateOffline";

        /// <summary>
        /// Deactivate offline event id
        /// </summary>
        public const string DeactivateOffline =
            "OfflineLicensingDialogViewModel.DeactivateOffline";

        /// <summary>
        /// validateInput method name
        /// </summary>
        public const string ValidateInput = "OfflineLicensingDialogViewModel.ValidateInput";

        /// <summary>
        /// To identify languages on Setting dialog
        /// </summary>
        public const string GetLanguages = "SettingDialogViewModel.GetLanguages";

        /// <summary>
        /// Load proxy op method
        /// </summary>
        public const string LoadProxySettings = "SettingDialogViewModel.LoadProxySettings";

        /// <summary>
        /// Save proxy op method
        /// </summary>
        public const string SaveProxySettings = "SettingDialogViewModel.SaveProxySettings";

        /// <summary>
        /// Footer viewmodel method name
        /// </summary>
        public const string FooterViewModelGetSystemId = "FooterViewModel.GetSystemId";

        /// <summary>
        /// Software Terms Viewmodel -accept event id
        /// </summary>
        public const string OnSoftwareTermsAcceptEventId = "SoftwareTermsViewModel.OnAccept";

        /// <summary>
        /// This is a method name
        /// </summary>
        public const string OnSoftwareTermsDeclineEventId = "SoftwareTermsViewModel.OnDecline";

        /// <summary>
        /// Proxy viewodel method name
        /// </summary>
        public const string GetSystemId = "GetSystemId";

        /// <summary>
        /// Continue proxy event id
        /// </summary>
        public const string ContinueProxyDialog = "ProxyDialogViewModel.ContinueProxyDialog";

        /// <summary>
        /// Deactivate online event id
        /// </summary>
        public const string DeactivateOnline = "OnlineDeactivateDialogViewModel.DeactivateOnline";

        /// <summary>
        /// Event id
        /// </summary>
        public const string DeactivateLicense = "DeactivateLicense";

        /// <summary>
        /// Event id - Get connection status
        /// </summary>
        public const string GetConnectionStatus = "GetConnectionStatus";

        /// <summary>
        /// Method name
        /// </summary>
        public const string GetProxyDetails = "GetProxyDetails";

        /// <summary>
        /// Event id - set proxy details
        /// </summary>
        public const string SetProxyDetails = "SetProxyDetails";

        /// <summary>
        /// Method name
        /// </summary>
        public const string BatchSaveOnlineLicensingOptions = "BatchSaveOnlineLicensingOptions";

        /// <summary>
        /// Method name
        /// </summary>
        public const string GetOnlineLicensingOptions = "GetOnlineLicensingOptions";

        /// <summary>
        /// ONLINE ACTIVATE DIALOG VIEW MODEL EVENT ID
        /// </summary>
        public const string ActivateProduct = "OnlineActivateDialogViewModel.ActivateProduct";

        /// <summary>
        /// Event id activate license
        /// </summary>
        public const string ActivateLicense = "ActivateLicense";

        /// <summary>
        /// Event id
        /// </summary>
        public const string ActivateLicenseOffline = "ActivateLicenseOffline";

        /// <summary>
        /// Event id
        /// </summary>
        public const string DeactivateOfflineApplyPermission = "DeactivateOfflineApplyPermission";

        /// <summary>
        /// Read license history
        /// </summary>
        public const string ReadLicenseHistory = "ReadLicenseHistory";

        /// <summary>
        /// Read license history and product details
        /// </summary>
        public const string ReadGraceHistory = "ReadGraceHistory";

        /// <summary>
        /// Read local license details
        /// </summary>
        public const string GetAllLicenseDetails = "GetAllLicenseDetails";

        /// <summary>
        /// Start grace period for product key
        /// </summary>
        public const string StartGracePeriod = "GraceLicenseDialogViewModel.StartGracePeriod";

        /// <summary>
        /// Event id Start grace period license
        /// </summary>
        public const string StartGraceLicense = "StartGraceLicense";

        /// <summary>
        /// Event for Activation dialog view model activate product by productkey
        /// </summary>
        public const string ActivateProductByProductKey =
            "ActivationDialogViewModel.ActivateProductByProductKey";

        /// <summary>
        ///  For ApplicationNotificationKeys.SaveMachineTag
        /// </summary>
        public const string SaveMachineTagEventId = "MachineTagDialogViewModel.SaveMachineTag";

        /// <summary>
        /// Event id for Set machine tag
        /// </summary>
        public const string SetMachineTag = "SetMachineTag";

        /// <summary>
        /// Event id for Get machine tag
        /// </summary>
        public const string GetMachineTag = "GetMachineTag";

        /// <summary>
        /// Event id for Machine Tag
        /// </summary>
        public const string MachineTagEvent = "MachineTagEvent";

        /// <summary>
        /// Event id for Refresh Product Update Event
        /// </summary>
        public const string RefreshProductUpdateEvent = "RefreshProductUpdateEvent";

        /// <summary>
        /// Event id for Machine Tag
        /// </summary>
        public const string MachineTag = "MachineTag";


        /// <summary>
        /// Event ID constant for UpdateInventoryViewModel - Error update
        /// </summary>
        public const string UpdateInventoryViewModelErrorUpdateEventId =
            "UpdateInventoryViewModel.ErrorUpdate";

        /// <summary>
        /// Event ID constant for Subscribe the SM Event
        /// </summary>
        public const string FetchSMUpdates = "MainViewModel.SubscribeSM";

        /// <summary>
        /// Unlicensed
        /// </summary>
        public const string Unlicensed = "Unlicensed";

        /// <summary>
        /// Licensed
        /// </summary>
        public const string Licensed = "Licensed";

        public const string Never = "Never";

        public const string Unknown = "Unknown";

        public const string SubscribeSM = "SubscribeSM";

        public const string RunRefreshInventoryHandlerInBackground = "RunRefreshInventoryHandlerInBackground";

        public const string RefreshLicenseInventoryHandler = "RefreshLicenseInventoryHandler";

        #endregion

        #region Copyright

        private static string yrCopyrt = DateTime.Now.Year.ToString();

        /// <summary>
        /// Built from yrCopyrt when the class is first used; changing yrCopyrt later does not
        /// update this string.
        /// </summary>
        public static string JalberioCopyright = "© " + yrCopyrt + " Fabrikam. All rights Reserved";

        #endregion
    }
}
