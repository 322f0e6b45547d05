namespace Evvedor.Ui.Constants
{
    using Evvedor.Common.Service;
    using Evvedor.Ui.Common;

    /// <summary>
    /// Codes the Updates tab reads from downloads (010), the update service (024) and the licence service.
    /// </summary>
    public enum ApiErrorCode
    {
        DownloadSuccess = ProductUpdateResponseCode.SUCCESS,
        ProductAlreadyDownloaded = ProductUpdateResponseCode.DOWNLOAD_ITEM_ALREADY_EXISTS_IN_DOWNLOAD_MANAGER,
        NoDownloadFound = ProductUpdateResponseCode.DOWNLOAD_INSTANCE_NOT_FOUND,
        CredentialNotFound = ServerMessageCodes.CLCResponseCodes.ProxyAuthenticationFailed,
        CLCServiceAPIConnectionNotEstablished = ServerMessageCodes.CLCResponseCodes.NetworkConnectionError,
        LicenseExceptionInvalidUpdateRequest = ServerMessageCodes.CLCResponseCodes.SWMServerError,
        Exceptionfromupdateservice = ServerMessageCodes.CLCResponseCodes.ServerError
    }

    /// <summary>
    /// Outcomes of the download calls of 010 that the update notification dialog checks.
    /// </summary>
    public static class DownloadStatusCode
    {
        public const ProductUpdateResponseCode Success = ProductUpdateResponseCode.SUCCESS;
        public const ProductUpdateResponseCode QueueDownloaded = ProductUpdateResponseCode.DOWNLOAD_ITEM_ALREADY_EXISTS_IN_DOWNLOAD_MANAGER;
        public const ProductUpdateResponseCode DownloadFailed = ProductUpdateResponseCode.DOWNLOAD_INSTANCE_NOT_FOUND;
    }

    public static class ApiConstants
    {
        /// <summary>
        /// Connection status the licence service reports (an HTTP status code).
        /// </summary>
        public enum ClientRequestStatus
        {
            Success = 200
        }
    }

    /// <summary>
    /// Connection status the licence service reports, and the code it fails with when the proxy wants credentials.
    /// </summary>
    public enum MldaConnectionStatus
    {
        Connected = 200,
        NotConnected = ServerMessageCodes.CLCResponseCodes.ProxyAuthenticationFailed
    }

    public enum MethodList
    {
        GetOnlineLicensingOptions,
        GetProxyDetails,
        SetProxyDetails,
        BatchSaveOnlineLicensingOptions
    }

}
