using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Logging.Impl;
using Evvedor.Ui.Common;
using Evvedor.Ui.ExternalInterface.ApiBase;
using Evvedor.Ui.ExternalInterface.Updates;

namespace Evvedor.Downloader
{
    /// <summary>
    /// Download links expire: these ask the update service for the active link of a product version.
    /// </summary>
    public static class Utility
    {
        /// <summary>
        /// True, with <paramref name="url"/> set to it, when the update service has another active link for
        /// the product version than <paramref name="url"/>; false when it has none, the same one, or does not answer.
        /// </summary>
        public static bool UrlExists(ref string url, string baseProductName, string baseProductVersion, ProxyCredentials proxyCredentials)
        {
            var activeUrl = GetActiveUrl(baseProductName, baseProductVersion, proxyCredentials, out _);
            if (string.IsNullOrEmpty(activeUrl) || activeUrl == url) return false;
            url = activeUrl;
            return true;
        }

        /// <summary>
        /// Moves the queued download of the product version to its active link and starts it there.
        /// </summary>
        public static ProductUpdateResponseCode UpdateNewUrl(string baseProductName, string baseProductVersion,
            ProxyCredentials proxyCredentials, bool isEventHandlerAttached)
        {
            var activeUrl = GetActiveUrl(baseProductName, baseProductVersion, proxyCredentials, out var failure);
            if (string.IsNullOrEmpty(activeUrl)) return failure;
            return new DownloadWrapper().StartDownload(new DownloadEventArgs
            {
                BaseProductName = baseProductName,
                BaseProductVersion = baseProductVersion,
                PackageCdnUrl = activeUrl,
                IsEventHandlerAttached = isEventHandlerAttached
            }).StatusCode;
        }

        private static string GetActiveUrl(string baseProductName, string baseProductVersion, ProxyCredentials proxyCredentials,
            out ProductUpdateResponseCode failure)
        {
            failure = ProductUpdateResponseCode.DOWNLOAD_INVALID_RESOURCE_FILE_URL;
            try
            {
                return new ProductUpdateManager().GetActiveUrl(baseProductName, baseProductVersion, proxyCredentials)?.DownloadUrl;
            }
            catch (ApiException ex)
            {
                Logger.Instance()?.Error(EventIds.Api_GetActiveUrl, ex.Message);
                failure = ProductUpdateResponseCode.UPDATE_SERVICE_NOT_STARTED;
                return null;
            }
        }
    }
}
