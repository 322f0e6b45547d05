namespace Evvedor.Ui.Common
{
    /// <summary>
    /// Product Update Feature API Response codes
    /// </summary>
    public enum ProductUpdateResponseCode
    {
        /// <summary>
        /// Update service not started yet.
        /// </summary>
        UPDATE_SERVICE_NOT_STARTED = 1206,

        /// <summary>
        /// Success
        /// </summary>
        SUCCESS = 1207,

        /// <summary>
        /// Download Item Already Exists In Download Manager
        /// </summary>
        DOWNLOAD_ITEM_ALREADY_EXISTS_IN_DOWNLOAD_MANAGER = 1208,

        /// <summary>
        /// Resource file URL is not valid.
        /// </summary>
        DOWNLOAD_INVALID_RESOURCE_FILE_URL = 1209,

        /// <summary>
        /// Server side error occured on Server machine.
        /// </summary>
        DOWNLOAD_INTERNAL_SERVER_ERROR = 1210,

        /// <summary>
        /// Specified ProductID, BaseVersion And LPE Version instance is not found
        /// </summary>
        DOWNLOAD_INSTANCE_NOT_FOUND = 1211,

        /// <summary>
        /// No space available on disk as needed for file download
        /// </summary>
        DOWNLOAD_NO_FREE_SPACE_FOUND_ON_DRIVE = 1212,

        /// <summary>
        /// Arguments passed in DownloadEvent's are not valid.
        /// </summary>
        DOWNLOAD_EVENT_ARGUMENTS_INVALID = 1213,

        /// <summary>
        /// Service error occured on Server machine.
        /// </summary>
        UPDATE_SERVICE_INTERNAL_SERVER_ERROR = 1214,

        /// <summary>
        /// Service error occured on Server machine.
        /// </summary>
        UPDATE_SERVICE_INTERNAL_ERROR = 125,

        /// <summary>
        /// Product not subscribed
        /// </summary>
        UPDATE_SERVICE_PRODUCT_NOT_SUBSCRIBED = 127,

        // The names the Software Manager (034) uses.
        UpdateProcessNotRunning = UPDATE_SERVICE_NOT_STARTED,
        UpdateSavePathNotFoundError = DOWNLOAD_NO_FREE_SPACE_FOUND_ON_DRIVE,
        ReleaseEolProductNotFoundError = 1215,
        UpdateIdentifierNotFoundError,
        AuthExpiredLicenseNotFoundError,
        UpdateSavePathEmptyError,
        UpdateSavePathInvalidError,
        DownloaderUpdateSavePathEmptyError,
        UpdateFileNotFoundLocallyError,
    }

}
