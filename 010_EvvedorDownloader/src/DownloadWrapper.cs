/*
 * Keeps one process-wide queue of segmented file downloads, each found by product name and
 * version, and hands out DownloadWrapper snapshots of them. Every public queue method takes
 * QueueLock and calls LoadQueue, so the saved queue is read once on first use, then works through
 * the shared DownloadManager. Several methods write the queue back through ProductDownloadDb. End
 * and failure states are saved from a thread-pool item, and TrackProgress adds a timer that saves
 * while any download works. GetDownloadManagerList also retries failed downloads against an
 * attempt count the caller keeps.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Logging.Impl;
using Evvedor.Ui.Common;
using SegmentDownloader.Core;

namespace Evvedor.Downloader
{
    /// <summary>
    /// The product download manager: one queue of segmented downloads, keyed by product name and version,
    /// kept in <see cref="ProductDownloadDb"/>. An instance is the view of one download.
    /// </summary>
    public class DownloadWrapper
    {
        /// <summary>
        /// This caps restarts across all failed downloads together. The count lives in the caller's
        /// downloadRetryAttempt, not per download.
        /// </summary>
        private const int MaxRetryAttempts = 3;

        /// <summary>
        /// Guards Manager.Downloads, isLoaded and progressTimer. The timer callback and the
        /// state-change save take it too, so a save does not run while a method here changes the
        /// queue.
        /// </summary>
        private static readonly object QueueLock = new object();

        private static readonly DownloadManager Manager = DownloadManager.Instance;

        /// <summary>
        /// This is set before loading, so a load that throws is not tried again. The queue then
        /// keeps whatever was added before the failure.
        /// </summary>
        private static bool isLoaded;

        /// <summary>
        /// Null until TrackProgress first runs. Later calls see it set and return.
        /// </summary>
        private static Timer progressTimer;

        public static ProxyCredentials ProxyCredential { get; set; }

        /// <summary>
        /// Wrap sets these once from the downloader at the moment the wrapper is made.
        /// </summary>
        public string BaseProductName { get; private set; }
        public string BaseProductVersion { get; private set; }
        public string ResourceFileUrl { get; private set; }
        public string LocalFile { get; private set; }
        public string State { get; private set; }
        public string FileSize { get; private set; }
        public string Transferred { get; private set; }
        public double Progress { get; private set; }
        public TimeSpan TimeLeft { get; private set; }
        public Exception LastError { get; private set; }
        /// <summary>
        /// Wrap always overwrites this. It is true only for a failed download that
        /// GetDownloadManagerList chose not to restart.
        /// </summary>
        public bool? ForcedDownloadFail { get; private set; } = false;
        public Dictionary<string, object> ExtendedProperties { get; private set; }

        /// <summary>
        /// Registers the swmdownload and https protocols (and http, for downloads served on the local network).
        /// </summary>
        public static void RegisterProtocols()
        {
            ProtocolProviderFactory.RegisterProtocolHandler("swmdownload");
            ProtocolProviderFactory.RegisterProtocolHandler("https");
            ProtocolProviderFactory.RegisterProtocolHandler("http");
        }

        public static void SetProxy(bool useProxy, string proxyHost, int proxyPort, bool bypassOnLocal, string userName, string password)
        {
            // With useProxy false, the factory proxy becomes null. An empty user name gives a
            // proxy without credentials, and the password is then ignored.
            ProtocolProviderFactory.Proxy = !useProxy ? null : new WebProxy(proxyHost, proxyPort)
            {
                BypassProxyOnLocal = bypassOnLocal,
                Credentials = string.IsNullOrEmpty(userName) ? null : new NetworkCredential(userName, password)
            };
        }

        /// <summary>
        /// All downloads of the queue. While downloads run (and no refresh is running), a failed one is
        /// started again up to MaxRetryAttempts times while the portal answers and its URL has not expired
        /// (<paramref name="downloadUrlExpiry"/>, Unix milliseconds, 0 = unknown); past that it is marked
        /// as a forced failure.
        /// </summary>
        public static DownloadResponse<List<DownloadWrapper>> GetDownloadManagerList(ref double downloadUrlExpiry,
            ref int downloadRetryAttempt, bool isDownloadRunning, bool isRefreshRunning, string portalUrl)
        {
            lock (QueueLock)
            {
                // Loads the saved queue on the first call in the process. Later calls find
                // isLoaded set and skip the load.
                LoadQueue();
                var downloads = Manager.Downloads;
                // An empty queue returns DOWNLOAD_INSTANCE_NOT_FOUND with no list, not SUCCESS
                // with an empty list.
                if (downloads.Count == 0)
                    return new DownloadResponse<List<DownloadWrapper>> { StatusCode = ProductUpdateResponseCode.DOWNLOAD_INSTANCE_NOT_FOUND };

                var forcedFail = new HashSet<SegmentDownloader.Core.Downloader>();
                // Retries happen only while the caller reports a running download and no refresh.
                // Otherwise failed downloads are listed without being forced to fail.
                if (isDownloadRunning && !isRefreshRunning)
                {
                    var proxy = ProtocolProviderFactory.Proxy as WebProxy;
                    // Example: with an expiry of 5000 and a current time of 5001, the URL is
                    // expired. An expiry of 0 never counts as expired.
                    var expired = downloadUrlExpiry > 0 &&
                                  DateTimeOffset.UtcNow.ToUnixTimeMilliseconds() > downloadUrlExpiry;
                    foreach (var failed in downloads.Where(d => d.State == DownloaderState.EndedWithError))
                    {
                        // The checks run in order: expiry, then the attempt count, then whether
                        // the portal answers through the current proxy. The network check
                        // therefore runs only when the first two pass. Example: with
                        // downloadRetryAttempt at 2 and two failed downloads, the first restarts
                        // and raises the count to 3, and the second goes into forcedFail.
                        if (!expired && downloadRetryAttempt < MaxRetryAttempts &&
                            AppHelper.CheckProxyStatus(portalUrl, proxy?.Address?.ToString(), proxy?.Credentials, proxy != null))
                        {
                            // The counter is passed by ref so the caller keeps it across polls.
                            // This method only ever raises it.
                            downloadRetryAttempt++;
                            Logger.Instance()?.Info(EventIds.DownloadWrapper_DownloadRestartingSegment, "Restarting download of {0}", failed.LocalFile);
                            failed.Start();
                        }
                        else
                        {
                            forcedFail.Add(failed);
                        }
                    }
                }

                // forcedFail marks only the downloads chosen in this call's pass. A later poll
                // decides again for each download still ended with error.
                var list = downloads.Select(d => Wrap(d, forcedFail.Contains(d))).ToList();
                return new DownloadResponse<List<DownloadWrapper>> { StatusCode = ProductUpdateResponseCode.SUCCESS, ResponseContent = list };
            }
        }

        /// <summary>
        /// The downloads that have not ended yet.
        /// </summary>
        public static List<DownloadWrapper> GetDownloadManagerQueue(string portalUrl)
        {
            lock (QueueLock)
            {
                LoadQueue();
                // Only the Ended state is filtered out. Downloads that ended with error stay in
                // this list.
                return Manager.Downloads.Where(d => d.State != DownloaderState.Ended).Select(d => Wrap(d, false)).ToList();
            }
        }

        public DownloadResponse<DownloadWrapper> AddDownloadItemToQueue(string baseProductName, string baseProductVersion,
            string baseProductDisplayName, string packageCdnUrl, string downloadLocation, int segments)
        {
            var args = new DownloadEventArgs
            {
                BaseProductName = baseProductName,
                BaseProductVersion = baseProductVersion,
                BaseProductDisplayName = baseProductDisplayName,
                PackageCdnUrl = packageCdnUrl
            };
            // An empty download location fails the same way as invalid arguments, before the lock
            // is taken.
            if (!args.IsValid(out var results) || string.IsNullOrEmpty(downloadLocation))
            {
                Logger.Instance()?.Error(EventIds.DownloadWrapper_AddDownloadItemToQueue, string.Join(" ", results.Select(r => r.ErrorMessage)));
                return new DownloadResponse<DownloadWrapper> { StatusCode = ProductUpdateResponseCode.DOWNLOAD_EVENT_ARGUMENTS_INVALID };
            }

            lock (QueueLock)
            {
                LoadQueue();
                // Name and version identify a download. Adding the same pair again returns the
                // queued download unchanged, even if the URL, path or segment count differ.
                var index = Manager.Downloads.FindDownloadItemIndex(baseProductName, baseProductVersion);
                if (index >= 0)
                {
                    Logger.Instance()?.Info(EventIds.DownloadWrapper_AddDownloadItemToQueue, LogMessage.DownloadItemExistsInDownloadQueue, baseProductName, baseProductVersion);
                    return new DownloadResponse<DownloadWrapper>
                    {
                        StatusCode = ProductUpdateResponseCode.DOWNLOAD_ITEM_ALREADY_EXISTS_IN_DOWNLOAD_MANAGER,
                        ResponseContent = Wrap(Manager.Downloads[index], false)
                    };
                }

                var directory = Path.GetDirectoryName(downloadLocation);
                // A bare file name has an empty directory part, so nothing is created and the file
                // lands in the working directory.
                if (!string.IsNullOrEmpty(directory)) Directory.CreateDirectory(directory);
                var downloader = Manager.Add(new SegmentDownloader.Core.Downloader(ResourceLocation.FromURL(packageCdnUrl), downloadLocation, segments));
                // Wrap, DownloaderStateChanged and ProductDownloadDb read these two keys by
                // indexer to name the download.
                downloader.ExtendedProperties["ProductName"] = baseProductName;
                downloader.ExtendedProperties["ProductVersion"] = baseProductVersion;
                // Subscribing here gets end and failure states logged and saved. LoadQueue
                // subscribes restored downloads the same way.
                downloader.StateChanged += DownloaderStateChanged;
                ProductDownloadDb.SaveDownloadItems(Manager.Downloads);
                return new DownloadResponse<DownloadWrapper> { StatusCode = ProductUpdateResponseCode.SUCCESS, ResponseContent = Wrap(downloader, false) };
            }
        }

        /// <summary>
        /// Starts, or resumes, the download of the product; a new CDN URL replaces the old one.
        /// </summary>
        public DownloadResponse<string> StartDownload(DownloadEventArgs downloadEventArgs)
        {
            return WithDownload(downloadEventArgs, EventIds.DownloadWrapper_StartDownload, downloader =>
            {
                // The URL is replaced before Start, so a download resumed from a saved queue uses
                // the fresh CDN address passed in.
                downloader.ResourceLocation.URL = downloadEventArgs.PackageCdnUrl;
                downloader.Start();
            });
        }

        public static DownloadResponse<string> PauseDownload(DownloadEventArgs downloadEventArgs)
        {
            return WithDownload(downloadEventArgs, EventIds.DownloadWrapper_PauseDownload, downloader => downloader.Pause());
        }

        /// <summary>
        /// Removes the download from the queue; a file that did not finish is deleted.
        /// </summary>
        public static DownloadResponse<string> CancelDownload(DownloadEventArgs downloadEventArgs)
        {
            return WithDownload(downloadEventArgs, EventIds.DownloadWrapper_CancelDownload, downloader =>
            {
                // The download leaves the manager first, then its partial file is deleted. A file
                // whose download reached Ended is kept.
                Manager.RemoveDownload(downloader);
                if (downloader.State != DownloaderState.Ended && File.Exists(downloader.LocalFile))
                    File.Delete(downloader.LocalFile);
            });
        }

        public static void PauseAllDownload()
        {
            lock (QueueLock)
            {
                LoadQueue();
                // Every download is paused, then the queue is saved so the paused states persist.
                Manager.PauseAll();
                ProductDownloadDb.SaveDownloadItems(Manager.Downloads);
            }
        }

        /// <summary>
        /// Saves the progress of running downloads every two seconds, so a restart resumes from there.
        /// </summary>
        public static void TrackProgress()
        {
            lock (QueueLock)
            {
                // A second call leaves the first timer in place, so at most one timer exists.
                if (progressTimer != null) return;
                // The timer fires first after 2000 ms and then every 2000 ms. It saves only while
                // some download is Working, so an idle queue is not rewritten.
                progressTimer = new Timer(_ =>
                {
                    lock (QueueLock)
                        if (Manager.Downloads.Any(d => d.State == DownloaderState.Working))
                            ProductDownloadDb.SaveDownloadItems(Manager.Downloads);
                }, null, 2000, 2000);
            }
        }

        private static DownloadResponse<string> WithDownload(DownloadEventArgs downloadEventArgs, string eventId,
            Action<SegmentDownloader.Core.Downloader> action)
        {
            // Invalid or null arguments return before the lock is taken and before LoadQueue runs.
            if (downloadEventArgs == null || !downloadEventArgs.IsValid(out _))
                return new DownloadResponse<string> { StatusCode = ProductUpdateResponseCode.DOWNLOAD_EVENT_ARGUMENTS_INVALID };
            lock (QueueLock)
            {
                LoadQueue();
                var downloads = Manager.Downloads;
                var index = downloads.FindDownloadItemIndex(downloadEventArgs.BaseProductName, downloadEventArgs.BaseProductVersion);
                if (index < 0)
                {
                    Logger.Instance()?.Error(eventId, LogMessage.DownloadInstanceNotFound, downloadEventArgs.BaseProductName, downloadEventArgs.BaseProductVersion);
                    return new DownloadResponse<string> { StatusCode = ProductUpdateResponseCode.DOWNLOAD_INSTANCE_NOT_FOUND };
                }
                // An exception from the action is logged and returned as
                // DOWNLOAD_INTERNAL_SERVER_ERROR. In that case the queue is not saved.
                try
                {
                    action(downloads[index]);
                }
                catch (Exception ex)
                {
                    Logger.Instance()?.Error(eventId, ex.Message);
                    return new DownloadResponse<string> { StatusCode = ProductUpdateResponseCode.DOWNLOAD_INTERNAL_SERVER_ERROR };
                }
                // The save comes after the action, so a pause, start or cancel is reflected in the
                // file.
                ProductDownloadDb.SaveDownloadItems(Manager.Downloads);
                return new DownloadResponse<string> { StatusCode = ProductUpdateResponseCode.SUCCESS, ResponseContent = downloads[index].LocalFile };
            }
        }

        private static void LoadQueue()
        {
            if (isLoaded) return;
            isLoaded = true;
            try
            {
                foreach (var downloader in ProductDownloadDb.LoadDownloadItems())
                {
                    // Restored downloads are subscribed before joining the manager, the same way
                    // new ones are in AddDownloadItemToQueue.
                    downloader.StateChanged += DownloaderStateChanged;
                    Manager.Add(downloader);
                }
            }
            catch (Exception ex)
            {
                Logger.Instance()?.Error(EventIds.DownloadWrapper_GetDownloadManagerList, ex.Message);
            }
        }

        /// <summary>
        /// Logs failures with the product name and version. For either end state, it queues a save
        /// to the thread pool, so the thread that raised the event does not wait for QueueLock.
        /// </summary>
        private static void DownloaderStateChanged(object sender, EventArgs e)
        {
            var downloader = (SegmentDownloader.Core.Downloader)sender;
            if (downloader.State == DownloaderState.EndedWithError)
                Logger.Instance()?.Error(EventIds.DownloadWrapper_DownloadStateChangedEventHandler, LogMessage.DownloadFailedLog,
                    downloader.State, downloader.ExtendedProperties["ProductName"], downloader.ExtendedProperties["ProductVersion"], DateTime.Now, downloader.LastError?.Message);
            if (downloader.State == DownloaderState.Ended || downloader.State == DownloaderState.EndedWithError)
                ThreadPool.QueueUserWorkItem(_ =>
                {
                    lock (QueueLock) ProductDownloadDb.SaveDownloadItems(Manager.Downloads);
                });
        }

        /// <summary>
        /// Copies the downloader's current values into a new wrapper. The forcedFail flag is
        /// decided by the caller, not read from the downloader.
        /// </summary>
        private static DownloadWrapper Wrap(SegmentDownloader.Core.Downloader downloader, bool forcedFail)
        {
            return new DownloadWrapper
            {
                BaseProductName = downloader.ExtendedProperties["ProductName"].ToString(),
                BaseProductVersion = downloader.ExtendedProperties["ProductVersion"].ToString(),
                ResourceFileUrl = downloader.ResourceLocation.GetResourceLocation(),
                LocalFile = downloader.LocalFile,
                State = downloader.State.ToString(),
                FileSize = downloader.RemoteFileInfo.GetFileSize(),
                Transferred = downloader.Transferred.ToFileSizeFormat(),
                Progress = downloader.Progress,
                TimeLeft = downloader.Left,
                LastError = downloader.LastError,
                ForcedDownloadFail = forcedFail,
                ExtendedProperties = downloader.ExtendedProperties
            };
        }
    }
}
