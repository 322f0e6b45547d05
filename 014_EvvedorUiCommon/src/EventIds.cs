namespace Evvedor.Ui.Common
{
    #region EventIds
    /// <summary>
    /// EventID Constants
    /// Before adding new Eventids plz take care that you are adding under exactly what module you want.
    /// </summary>
    public static class EventIds
    {
        /// <summary>
        /// Api Caller method name for GetAllProductUpdates
        /// </summary>
        public const string Api_GetAllProductUpdates = "ExternalInterface.Updates.ProductUpdateManager.GetAllProductUpdates";

        /// <summary>
        /// Api Caller method name for GetActiveUrl
        /// </summary>
        public const string Api_GetActiveUrl = "ExternalInterface.Updates.ProductUpdateManager.GetActiveUrl";

        /// <summary>
        /// Api Caller method name for Subscribing SM from Check inventory
        /// </summary>
        public const string Api_SubscribeSM = "ExternalInterface.Updates.ProductUpdateManager.SubscribeSM";

        /// <summary>
        /// Api Caller method name for SaveConnections
        /// </summary>
        public const string Api_SaveConnections = "ExternalInterface.Updates.ProductUpdateManager.SaveConnections";

        /// <summary>
        /// Api Caller method name for SetProxyDetails
        /// </summary>
        public const string Api_SetProxyDetails = "ExternalInterface.Updates.ProductUpdateManager.SetProxyDetails";

        /// <summary>
        /// Api Caller method name for GetProxyDetails
        /// </summary>
        public const string Api_GetProxyDetails = "ExternalInterface.Updates.ProductUpdateManager.GetProxyDetails";

        /// <summary>
        /// Api Caller method name for GetProductUpdatesOnline
        /// </summary>
        public const string Api_GetProductUpdatesOnline = "ExternalInterface.Updates.ProductUpdateManager.GetProductUpdatesOnline";

        /// <summary>
        /// APICLIENT EventId constant
        /// </summary>
        public const string APICLIENT = "ApiClient";

        /// <summary>
        /// HandleApiResponse method EventIds constant
        /// </summary>
        public const string HandleApiResponse = "ExternalInterface.ApiBase.HandleApiResponse";

        /// <summary>
        /// GetFeatureResposneList method EventId constant
        /// </summary>
        public const string GetFeatureResposneList = "UI.ViewModel.UpdateInventoryViewModel.GetFeatureResposneList";

        /// <summary>
        /// StartDownload method EventId constant
        /// </summary>
        public const string StartDownloadMethod = "Downloader.DownloadWrapper.StartDownload";

        /// <summary>
        /// CancelDownload method EventId constant
        /// </summary>
        public const string CancelDownloadMethod = "Downloader.DownloadWrapper.CancelDownload";

        /// <summary>
        /// DownloadEndingEventHandler method EventIds constant
        /// </summary>
        public const string DownloadEndingEventHandlerMethod = "Downloader.DownloadWrapper.DownloadEndingEventHandler";

        /// <summary>
        /// ResumeInstance method EventIds constant
        /// </summary>
        public const string ResumeInstanceMethod = "ViewModel.UpdateInventoryViewModel.ResumeInstance";

        /// <summary>
        /// CheckDownloads method EventIds constant
        /// </summary>
        public const string CheckDownloadsMethod = "ViewModel.UpdateInventoryViewModel.CheckDownloads";

        /// <summary>
        /// PauseDownload method EventIds constant
        /// </summary>
        public const string PauseDownloadMethod = "Downloader.DownloadWrapper.PauseDownload";

        /// <summary>
        /// LaunchInstaller EventId constant
        /// </summary>
        public const string UpdateNotificationDialogViewModel_LaunchInstaller = "ViewModel.UpdateNotificationDialogViewModel.LaunchInstaller";

        /// <summary>
        /// ExtractInstaller EventId constant
        /// </summary>
        public const string UpdateNotificationDialogViewModel_ExtractInstaller = "ViewModel.UpdateNotificationDialogViewModel.ExtractInstaller";

        /// <summary>
        /// StopSMServices EventId constant
        /// </summary>
        public const string UpdateNotificationDialogViewModel_StopSMServices = "ViewModel.UpdateNotificationDialogViewModel.StopSMServices";

        /// <summary>
        /// RefreshLicenseInventory EventIds constant
        /// </summary>
        public const string RefreshLicenseInventory = "ViewModel.RefreshLicenseInventoryHandler";

        /// <summary>
        /// HtmlRichTextBoxBehavior_OnValueChanged EventIds constant
        /// </summary>
        public const string HtmlRichTextBoxBehavior_OnValueChanged = "ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged";


        /// <summary>
        /// DownloadWrapper_AddDownloadItemToQueue EventIds constant
        /// </summary>
        public const string DownloadWrapper_AddDownloadItemToQueue = "DownloadWrapper.AddDownloadItemToQueue";

        /// <summary>
        /// DownloadWrapper_CancelDownload EventIds constant
        /// </summary>
        public const string DownloadWrapper_CancelDownload = "DownloadWrapper.CancelDownload";

        /// <summary>
        /// DownloadWrapper_CancelAllDownload EventIds constant
        /// </summary>
        public const string DownloadWrapper_CancelAllDownload = "DownloadWrapper.CancelAllDownload";

        /// <summary>
        /// DownloadWrapper_CheckRunningSegments EventIds constant
        /// </summary>
        public const string DownloadWrapper_CheckRunningSegments = "DownloadWrapper.CheckRunningSegments";

        /// <summary>
        /// DownloadWrapper_GetDownloadManagerList EventIds constant
        /// </summary>
        public const string DownloadWrapper_GetDownloadManagerList = "DownloadWrapper.GetDownloadManagerList";

        /// <summary>
        /// DownloadWrapper_ObjDownload_SegmentFailed EventIds constant
        /// </summary>
        public const string DownloadWrapper_ObjDownload_SegmentFailed = "DownloadWrapper.ObjDownload_SegmentFailed";

        /// <summary>
        /// DownloadWrapper_PauseDownload EventIds constant
        /// </summary>
        public const string DownloadWrapper_PauseDownload = "DownloadWrapper.PauseDownload";

        /// <summary>
        /// DownloadWrapper_StartDownload EventIds constant
        /// </summary>
        public const string DownloadWrapper_StartDownload = "DownloadWrapper.StartDownload";

        /// <summary>
        /// DownloadWrapper_StartAllDownload EventIds constant
        /// </summary>
        public const string DownloadWrapper_StartAllDownload = "DownloadWrapper.StartAllDownload";

        /// <summary>
        /// DownloadWrapper_PauseAllDownload EventIds constant
        /// </summary>
        public const string DownloadWrapper_PauseAllDownload = "DownloadWrapper.PauseAllDownload";

        /// <summary>
        /// DownloadWrapper_GetFileSize EventIds constant
        /// </summary>
        public const string DownloadWrapper_GetFileSize = "DownloadWrapper.GetFileSize";

        /// <summary>
        /// DownloadWrapper_IsFreeSpaceAvailableOnDrive EventIds constant
        /// </summary>
        public const string DownloadWrapper_IsFreeSpaceAvailableOnDrive = "DownloadWrapper.IsFreeSpaceAvailableOnDrive";

        /// <summary>
        /// DownloadWrapper_DownloadRestartingSegment EventIds constant
        /// </summary>
        public const string DownloadWrapper_DownloadRestartingSegment = "DownloadWrapper.DownloadRestartingSegment";

        /// <summary>
        /// DownloadWrapper_DownloaderSegmentStartingEventHandler EventIds constant
        /// </summary>
        public const string DownloadWrapper_DownloaderSegmentStartingEventHandler = "DownloadWrapper.DownloaderSegmentStartingEventHandler";

        /// <summary>
        /// DownloadWrapper_DownloadSegmentStartedEventHandler EventIds constant
        /// </summary>
        public const string DownloadWrapper_DownloadSegmentStartedEventHandler = "DownloadWrapper.DownloadSegmentStartedEventHandler";

        /// <summary>
        /// DownloadWrapper_DownloadSegmentStopedEventHandler EventIds constant
        /// </summary>
        public const string DownloadWrapper_DownloadSegmentStopedEventHandler = "DownloadWrapper.DownloadSegmentStopedEventHandler";

        /// <summary>
        /// DownloadWrapper_SegmentFailed EventIds constant
        /// </summary>
        public const string DownloadWrapper_SegmentFailed = "DownloadWrapper.SegmentFailed";

        /// <summary>
        /// DownloadWrapper_DownloadSegmentFailedEventHandler EventIds constant
        /// </summary>
        public const string DownloadWrapper_DownloadSegmentFailedEventHandler = "DownloadWrapper.DownloadSegmentFailedEventHandler";

        /// <summary>
        /// DownloadWrapper_DownloadEndingEventHandler EventIds constant
        /// </summary>
        public const string DownloadWrapper_DownloadEndingEventHandler = "DownloadWrapper.DownloadEndingEventHandler";

        /// <summary>
        /// DownloadWrapper_DownloadInfoReceivedEventHandler EventIds constant
        /// </summary>
        public const string DownloadWrapper_DownloadInfoReceivedEventHandler = "DownloadWrapper.DownloadInfoReceivedEventHandler";

        /// <summary>
        /// DownloadWrapper_DownloadStateChangedEventHandler EventIds constant
        /// </summary>
        public const string DownloadWrapper_DownloadStateChangedEventHandler = "DownloadWrapper.DownloadStateChangedEventHandler";

        /// <summary>
        /// UpdateInventoryViewModel_ResumeDownload EventIds constant
        /// </summary>
        public const string UpdateInventoryViewModel_ResumeDownload = "UpdateInventoryViewModel.ResumeDownload";

        /// <summary>
        /// UpdateInventoryViewModel_StartDownload EventIds constant
        /// </summary>
        public const string UpdateInventoryViewModel_StartDownload = "UpdateInventoryViewModel.StartDownload";

        /// <summary>
        /// UpdateInventoryViewModel_OpenDownloadFile EventIds constant
        /// </summary>
        public const string UpdateInventoryViewModel_OpenDownloadFile = "UpdateInventoryViewModel.OpenDownloadFile";

        /// <summary>
        /// ProductDownloadDb_SaveDownloadItems EventIds constant
        /// </summary>
        public const string ProductDownloadDb_SaveDownloadItems = "ProductDownloadDb.SaveDownloadItems";

        /// <summary>
        /// ProductDownloadDb_LoadDownloadItems EventIds constant
        /// </summary>
        public const string ProductDownloadDb_LoadDownloadItems = "ProductDownloadDb.LoadDownloadItems";

        /// <summary>
        /// ProductDownloadDb_LoadPersistedObjects EventIds constant
        /// </summary>
        public const string ProductDownloadDb_LoadPersistedObjects = "ProductDownloadDb.LoadPersistedObjects";

        /// <summary>
        /// UpdateInventoryViewModel_DeleteExistingFile EventIds constant
        /// </summary>
        public const string UpdateInventoryViewModel_DeleteExistingFile = "UpdateInventoryViewModel.DeleteExistingFile";
    }
    #endregion
}
