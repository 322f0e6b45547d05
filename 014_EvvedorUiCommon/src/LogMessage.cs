namespace Evvedor.Ui.Common
{
    /// <summary>
    /// LogMessage Constants
    /// Before adding new LogMessages plz take care that you are adding under exactly what module you want.
    /// </summary>
    public static class LogMessage
    {
        /// <summary>
        /// Download Instance not found log message
        /// </summary>
        public const string DownloadInstanceNotFound = "Unable to find the download element with BaseProductName={0} and BaseProductVersion={1}";

        /// <summary>
        /// Download Started/Resumed/Ended log message
        /// </summary>
        public const string DownloadLogMsg = "Download {0} for {1}  {2} on {3}";

        /// <summary>
        /// Download Failed log message
        /// </summary>
        public const string DownloadFailedLog = "Download {0} for {1} {2} on {3}. {4}";

        /// <summary>
        /// Download Package cdn url is not
        /// </summary>
        public const string DownloadPackageCdnUrlIsNot = "Server doesn't recognize requested URL";

        /// <summary>
        /// Log message when the no free space found on drive.
        /// </summary>
        public const string NoFreeSpaceFoundOnDrive = "No space available on disk as needed for file download";

        /// <summary>
        /// Url is not exists
        /// </summary>
        public const string UrlIsNotExists = "Server doesn't recognize requested URL";

        /// <summary>
        ///  When HTTP status is not success
        /// </summary>
        public const string UpdateApiHttpError = "HTTP status {0} received for {1}.";

        /// <summary>
        /// when service is not up
        /// </summary>
        public const string UpdateApiServiceDownError = "The local product update service on your machine is down.";

        /// <summary>
        /// download exe file missing message to show end user
        /// </summary>
        public const string MissingResourcesMsg = "Files/Folders have been deleted or moved, please download again.";

        /// <summary>
        /// Log message when the item already exists in download queue
        /// </summary>
        public const string DownloadItemExistsInDownloadQueue = "A download item that has the attribute values {0} {1} already exists in download queue.";

        /// <summary>
        /// Log message when the Internet Connection is not available on user machine.
        /// </summary>
        public const string NoInternetConnectionLog = "No Internet Connectivity found on User Machine.";

        /// <summary>
        /// message is to delete existing file.
        /// </summary>
        public const string DeleteExistingFile = "Delete the existing file before retrying the download.";

        /// <summary>
        /// Error on create release file
        /// </summary>
        public const string ClcCreateLicenseReleaseFileFailed = "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Generation of release file failed. Please contact support team for resolution.";

        /// <summary>
        /// License deactivate offline  bad content is uploaded
        /// </summary>
        public const string ClcOfflineBadDeactivationContent = "Exception occurred on CLC call, response code {0} received for {1}. Info: Uploaded file is not a license deactivation file or is corrupt. Please upload valid license deactivation file.";

        /// <summary>
        /// License deactivate offline  Product name or veriosn is mismatch
        /// </summary>
        public const string ClcOfflineDeactivationContentMismatch = "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Feature Name or Version is Mismatched.";

        /// <summary>
        /// License deactivate offline Feature name or version is mismatched.
        /// </summary>
        public const string ClcOfflineDeactivationAidMismatch = "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : The license deactivation file or string provided is for different Feature name and Version. Please deactivate the latest or top license before attempting to deactivate older license activations.";

        /// <summary>
        /// License deactivate online  No more activation are allowed
        /// </summary>
        public const string ClcOnlineNomoreDeactivationsAllowed = "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : The license deactivation file for different System ID. Please ensure that you are deactivating the license on the correct machine.";

        /// <summary>
        /// When deactivation is failed due to some other reason
        /// </summary>
        public const string ClcUnknownDeactivationIssue = "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Deactivation failed due to some technical error. Please contact support team for resolution.";

        /// <summary>
        /// License activate offline  bad content is uploaded
        /// </summary>
        public const string ClcOfflineBadActivationContent = "Exception occurred on CLC call, response code {0} received for {1}. Info: Uploaded file is not a license activation file or is corrupt. Please upload valid license activation file.";

        /// <summary>
        /// License activate offline  Product name or veriosn is mismatch
        /// </summary>
        public const string ClcOfflineActivationContentMismatch = "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Feature Name or Version is Mismatched.";

        /// <summary>
        /// License activate online  No more activation are allowed
        /// </summary>
        public const string ClcOnlineNomoreActivationsAllowed = "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : The license activation file for different System ID. Please ensure that you are activating the license on the correct machine.";

        /// <summary>
        /// When activation is failed due to some other reason
        /// </summary>
        public const string ClcUnknownActivationIssue = "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Activation failed due to some technical error. Please contact support team for resolution.";

        /// <summary>
        /// License Activate offline incorrect product key.
        /// </summary>
        public const string InvalidProductKey = " Exception occurred on CLC call, response code {0} received for {1}. Key is invalid. Please obtain a valid product key and try again.";
    }
}
