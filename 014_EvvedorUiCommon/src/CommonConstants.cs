namespace Evvedor.Ui.Common
{
    /// <summary>
    /// Keys, service route paths, download states and ping settings shared by the update and
    /// license code.
    /// </summary>
    public static class CommonConstants
    {
        /// <summary>
        /// Key for Download Folder Name
        /// </summary>
        public const string DownloadFolderNameKey = "DownloadFolderName";

        /// <summary>
        /// Product Update api version.
        /// </summary>
        public const string UpdateApiVersion = "v1";

        /// <summary>
        /// getting all product updates api path
        /// </summary>
        public const string GetAllApiPath = "/updates";

        /// <summary>
        /// Subscribe SM api path
        /// </summary>
        public const string SubscribeSM = "/updates/Subscribe";

        /// <summary>
        /// Api path for get active url from db
        /// </summary>
        public const string GetActiveUrlApiPath = "/updates/activeurl";

        /// <summary>
        /// Is Scheduler failed API pPath
        /// </summary>
        public const string IsSchedulerFailedApiPath = "/updates/isschedulerfailed";

        /// <summary>
        /// API path for the Schedulere failed products
        /// </summary>
        public const string SchedulerFailedOroductsApiPath = "/updates/schedulerfailedproducts";

        /// <summary>
        /// Api path for connection options
        /// </summary>
        public const string ConnectionOptionsApiPath = "/connectionoptions";

        /// <summary>
        /// Api path for getting proxy details
        /// </summary>
        public const string ProxyApiPath = "/proxies";

        /// <summary>
        /// get updates based on platform
        /// </summary>
        public const string GetProductUpdatesOnlineApiPath = "/updates/getproductupdatesonline";

        /// <summary>
        /// Cancelled
        /// </summary>
        public const string DownloadCancelled = "cancelled";

        /// <summary>
        /// Resume
        /// </summary>
        public const string DownloadResume = "resumed";

        /// <summary>
        /// Ended
        /// </summary>
        public const string DownloadEnded = "ended";

        /// <summary>
        /// Active Url Cache key
        /// </summary>
        public const string ActiveUrlCacheKey = "{bb6e9c57-aab1-ad01-9f1e-91e6b4864fd9}";

        /// <summary>
        /// Licensed
        /// </summary>
        public const string Licensed = "Licensed";

        /// <summary>
        /// Un Licensed
        /// </summary>
        public const string Unlicensed = "Unlicensed";

        /// <summary>
        /// Ping Count.
        /// </summary>
        public const int PingCount = 1;

        /// <summary>
        /// Time Out value for Ping
        /// </summary>
        public const int TimeOut = 2000;

        /// <summary>
        /// Ping Uri value formet.
        /// </summary>
        public const string PingUri = "http://{0}:{1}";

        /// <summary>
        /// SoftWareManager base product name to Server check mapping.
        /// </summary>
        public const string SMBaseProductName = "SoftwareManager";

        /// <summary>
        /// Allow User Selection For Download
        /// </summary>
        public const string AllowUserSelectionForDownload = "AllowUserSelectionForDownload";
    }
}
