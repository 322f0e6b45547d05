/*
 * Runs the update-notification dialog for one product update: it downloads the update package
 * through DownloadWrapper, follows its progress on a background task, then unzips the package and
 * launches the installer once three Windows services are stopped. StartDownload checks the proxy
 * and internet connection and builds the .zip target path. It then hands off to
 * StartDownloadProcess on a worker task, which queues and starts the download and calls
 * RefreshDownloadDetails to begin polling. Each poll runs CheckProductUpdates, which copies the
 * download manager's per-entry state onto the shown items through CheckDownloads and
 * UpdateProductitem. When an item reaches Successful while polling is active,
 * ExtractAndLaunchInstaller runs. IsDownloadOperationRunning blocks overlapping start or launch
 * requests, IsDownloadRunning (mirrored into UserProfile) keeps the polling loop alive, and proxy
 * settings and credentials are shared through the static UserProfile.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO.Compression;
using System.Linq;
using System.Net;
using Evvedor.Common.Configuration;
using Evvedor.Downloader;
using Evvedor.Ui.ExternalInterface.ApiBase;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.ExternalInterface.Updates;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Common;
using Evvedor.Ui.Constants;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;
using System.Diagnostics;
using System.Windows.Input;
using Forms = System.Windows.Forms;
using Evvedor.Common.Logging;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Common.Dto.Services.DataContracts;
using System.Threading.Tasks;
using System.Threading;
using System.IO;
using System.ServiceProcess;

namespace Evvedor.Ui.ViewModel
{
    public class UpdateNotificationDialogViewModel : ViewModelBase
    {
        /// <summary>
        /// Used only to ask for the connection status that decides whether proxy credentials must
        /// be requested.
        /// </summary>
        private readonly ILicenseManager licenseManager;        
        /// <summary>
        /// This instance queues and starts downloads; tracking, cancelling, proxy setup and list
        /// queries go through static DownloadWrapper members instead.
        /// </summary>
        private readonly DownloadWrapper downloadWrapper;

        private string dialogContent;
        private ObservableCollection<ProductUpdateViewDetails> productUpdates;
        /// <summary>
        /// True when the download manager holds no unfinished entry for the products shown here;
        /// the constructor starts it at true.
        /// </summary>
        private bool isDownloadManagerQueueEmpty;
        /// <summary>
        /// Starts as an empty instance rather than null, so bindings to Product have an object to
        /// read.
        /// </summary>
        private ProductUpdateViewDetails product = new ProductUpdateViewDetails();
        /// <summary>
        /// Re-entry guard for StartDownload and ExtractAndLaunchInstaller; each failure path sets
        /// it back to false, and StartDownloadProcess clears it when queueing finishes.
        /// </summary>
        private bool isdownloadOperationRunning;
        private bool isDownloadRunning;
        /// <summary>
        /// Passed by ref to GetDownloadManagerList on every poll, so its value carries over from
        /// one poll to the next.
        /// </summary>
        private int downloadRetryAttempt;
        /// <summary>
        /// Once UpdateProductitem sets this, it stays true until StartDownload resets it for a new
        /// attempt, and while true a Paused state is shown as Failed.
        /// </summary>
        private bool forceFailed;
        private bool isInstallerLaunchedFailed;
        private string downloadFailedReason;
        private string errorMessage;

        public ICommand StartDownloadCommand { get; set; }
        public ICommand LaunchInstallerCommand { get; set; }
        public ICommand RetryDownloadCommand { get; set; }
        public ICommand CloseUpdateNotificationDialogCommand { get; set; }
        /// <summary>
        /// The owning view must assign this before the close command runs, because
        /// CloseUpdateNotificationDialog invokes it without a null check.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        public string DialogContent
        {
            get { return dialogContent; }
            set
            {
                dialogContent = value;
                OnPropertyChanged("DialogContent");
            }
        }

        public ObservableCollection<ProductUpdateViewDetails> ProductUpdates
        {
            get { return productUpdates; }
            set
            {
                productUpdates = value;
                OnPropertyChanged("ProductUpdates");
            }
        }

        public ProductUpdateViewDetails Product
        {
            get { return product; }
            set
            {
                product = value;
                OnPropertyChanged("Product");
            }
        }

        /// <summary>
        /// Reads the setting on every access; a missing or non-numeric value leaves TryParse at 0.
        /// For example "4" gives 4 and "" gives 0. The result is passed to AddDownloadItemToQueue.
        /// </summary>
        public int DownloadSegments
        {
            get
            {
                int value;
                int.TryParse(AppSettings.GetStringValue("DownloadSegments", string.Empty), out value);
                return value;
            }
        }

        public bool IsDownloadOperationRunning
        {
            get
            {
                return isdownloadOperationRunning;
            }
            set
            {
                isdownloadOperationRunning = value;
                OnPropertyChanged("IsDownloadOperationRunning");
            }
        }

        /// <summary>
        /// The setter also writes UserProfile.IsDownloadRunning, so code reading UserProfile sees
        /// the same flag. The polling loop in RefreshDownloadDetails runs only while this is true.
        /// </summary>
        public bool IsDownloadRunning
        {
            get
            {
                return isDownloadRunning;
            }
            set
            {
                isDownloadRunning = value;
                UserProfile.IsDownloadRunning = value;
                OnPropertyChanged("IsDownloadRunning");
            }
        }

        /// <summary>
        /// Set when a polling task starts and cleared when that task ends, so only one polling loop
        /// runs at a time.
        /// </summary>
        public bool IsInitialized { get; set; }

        public bool IsDownloadManagerQueueEmpty
        {
            get
            {
                return isDownloadManagerQueueEmpty;
            }
            set
            {
                isDownloadManagerQueueEmpty = value;
                OnPropertyChanged("IsDownloadManagerQueueEmpty");
            }
        }

        public string DownloadFailedReason
        {
            get
            {
                return downloadFailedReason;
            }
            set
            {
                downloadFailedReason = value;
                OnPropertyChanged("DownloadFailedReason");
            }
        }

        public string ErrorMessage
        {
            get
            {
                return errorMessage;
            }
            set
            {
                errorMessage = value;
                OnPropertyChanged("ErrorMessage");
            }
        }

        public bool IsInstallerLaunchedFailed
        {
            get
            {
                return isInstallerLaunchedFailed;
            }
            set
            {
                isInstallerLaunchedFailed = value;
                OnPropertyChanged("IsInstallerLaunchedFailed");
            }
        }

        /// <summary>
        /// RegisterProtocols is a static call and runs again each time a dialog view model is
        /// constructed.
        /// </summary>
        public UpdateNotificationDialogViewModel()
        {
            InitializeBaseCommand();
            downloadWrapper = new DownloadWrapper();            
            IsDownloadManagerQueueEmpty = true;
            licenseManager = new LicensingManager();
            DownloadWrapper.RegisterProtocols();
        }

        private void InitializeBaseCommand()
        {
            StartDownloadCommand = new BaseCommand(StartDownload);
            LaunchInstallerCommand = new BaseCommand(ExtractAndLaunchInstaller);
            RetryDownloadCommand = new BaseCommand(RetryDownload);
            CloseUpdateNotificationDialogCommand = new BaseCommand(CloseUpdateNotificationDialog);
        }

        /// <summary>
        /// CancelDownload keeps a finished download whose file exists. The dialog is closed next,
        /// and only then is the disabled overlay removed.
        /// </summary>
        private void CloseUpdateNotificationDialog(object product)
        {
            CancelDownload(product);
            CloseDialogBox.Invoke();
            AdornSetter.RemoveDisabledLook();
        }

        /// <summary>
        /// The API error code is converted to a string and used as the key for the user-facing
        /// message text.
        /// </summary>
        private void HandleApiException(ApiException ex)
        {
            NotificationDialog notification = new NotificationDialog(Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(ex.ErrorCode.ToString(), false), UiHelper.DialogType.Error);
            notification.ShowMessage();
        }

        /// <summary>
        /// Proxy settings are loaded into UserProfile only if none are cached. A credential prompt
        /// is then shown in a loop until no retry is requested. An empty or whitespace URL skips
        /// all of it.
        /// </summary>
        private void CheckProxyAuthentication(string webRequestUrl)
        {
            if (!string.IsNullOrWhiteSpace(webRequestUrl))
            {
                try
                {
                    // The settings are fetched from the product update service only the first
                    // time; later calls reuse the copy in UserProfile. Convert.ToInt32 turns the
                    // returned port value into a number.
                    if (UserProfile.ProxySettings == null)
                    {
                        ProductUpdateManager productUpdateManager = new ProductUpdateManager();
                        ProxySettingResponse proxySettings = productUpdateManager.GetProxyDetails();
                        UserProfile.ProxySettings = new ProxySettings
                        {
                            IsProxyRequired = proxySettings.IsManual,
                            ProxyHostUrl = proxySettings.ProxyHostUrl,
                            ProxyPortNo = Convert.ToInt32(proxySettings.ProxyPortNo)
                        };
                    }
                }
                catch (ApiException ex)
                {
                    HandleApiException(ex);
                    // Returning here skips the credential loop, so UserProfile.ProxySettings may
                    // still be null for the caller.
                    return;
                }

                // Credentials are checked only when the proxy is required; otherwise the loop
                // below never prompts.
                bool isProxyCredentialRequired = UserProfile.ProxySettings.IsProxyRequired ? CheckIsProxyCredentialRequired() : false;
                bool isTryToProxyAuthenticateAgain;

                // The loop runs again only when the user pressed Continue in the proxy dialog. The
                // flag is cleared at once, so each further pass needs another Continue.
                do
                {
                    isTryToProxyAuthenticateAgain = false;
                    if (UserProfile.ProxySettings.IsProxyRequired && AppHelper.IsInternetConnected() && isProxyCredentialRequired)
                    {
                        if (UserProfile.ProxyCredential == null || UserProfile.ProxyCredential.Password == null)
                        {
                            // The overlay is reset and applied while a credential prompt may open;
                            // it is removed once after the loop ends.
                            AdornSetter.RemoveDisabledLook();
                            AdornSetter.ApplyDisabledLook();

                            // The proxy dialog opens only when the stored credentials do not
                            // validate.
                            if (!CommonMethods.ValidateStoredCredentials())
                            {
                                ProxyDialog proxyDialog = new ProxyDialog(ProxyRequester.UpdateModule, webRequestUrl);
                                proxyDialog.ShowDialog();
                            }

                            if (UserProfile.IsProxyDialogContinueClicked)
                            {
                                isTryToProxyAuthenticateAgain = true;
                                UserProfile.IsProxyDialogContinueClicked = false;
                            }
                        }
                    }
                } while (isTryToProxyAuthenticateAgain);

                AdornSetter.RemoveDisabledLook();
            }
        }

        /// <summary>
        /// Returns true when the license manager reports any status other than Connected, or throws
        /// with the NotConnected code as its message. Any other exception shows a server error,
        /// clears the stored proxy credential and returns false.
        /// </summary>
        private bool CheckIsProxyCredentialRequired()
        {
            bool isProxyCredentialRequired = false;

            try
            {
                ConnectionStatusResponse connectionStatus = licenseManager.GetConnectionStatus(UserProfile.ProxyCredential);

                if (connectionStatus.ConnectionStatus != (int)MldaConnectionStatus.Connected)
                {
                    isProxyCredentialRequired = true;
                }
            }
            catch (Exception ex)
            {
                // The thrown message is compared with the numeric NotConnected code written as a
                // string. A match means a credential is needed; any other message is treated as a
                // server error.
                if (ex.Message != ((int)MldaConnectionStatus.NotConnected).ToString())
                {
                    LogWriter.Error("GetConnectionStatus", Resource.SAM_USRMSG_PROXY_SERVER_ERROR, ex.Message);
                    NotificationDialog notification = new NotificationDialog(Resource.SAM_WindowTitleForConnectionError, Resource.SAM_USERMSG_SWM_SERVER_ERROR);
                    notification.ShowMessage();
                    UserProfile.ProxyCredential = null;
                }
                else
                {
                    isProxyCredentialRequired = true;
                    return isProxyCredentialRequired;
                }
            }

            return isProxyCredentialRequired;
        }        

        /// <summary>
        /// The configured name is appended with no separator, so it must begin with one; for
        /// example a data folder path plus "\Updates" gives that path followed by "\Updates".
        /// </summary>
        public string DownloadFolderName
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + AppSettings.GetStringValue("DownloadFolderName", string.Empty);
            }
        }

        /// <summary>
        /// Shows a connection error dialog under the disabled overlay, removes the overlay again
        /// and returns false when there is no connection.
        /// </summary>
        private bool IsInternetConnected()
        {
            if (AppHelper.IsInternetConnected())
            {
                return true;
            }
            else
            {
                AdornSetter.ApplyDisabledLook();
                NotificationDialog notification = new NotificationDialog(Resource.SAM_WindowTitleForConnectionError, Resource.SAM_USERMSG_NO_INTERNET_CONNECTION, UiHelper.DialogType.Error);
                notification.ShowMessage();
                AdornSetter.RemoveDisabledLook();
                return false;
            }
        }

        /// <summary>
        /// With resetFlag true, or when no proxy is required, the downloader proxy is cleared.
        /// Otherwise host, port, local bypass, user name and the password from the WebProxy's
        /// NetworkCredential are passed on. StartDownload returns before this call whenever a
        /// required proxy has no credential, so ProxyCredential is set on that path.
        /// </summary>
        private void UpdateDownloaderProxy(bool resetFlag)
        {
            if (resetFlag || UserProfile.ProxySettings == null || !UserProfile.ProxySettings.IsProxyRequired)
            {
                DownloadWrapper.SetProxy(false, null, 0, false, null, null);
            }
            else
            {
                DownloadWrapper.SetProxy(UserProfile.ProxySettings.IsProxyRequired,
                    UserProfile.ProxySettings.ProxyHostUrl,
                    UserProfile.ProxySettings.ProxyPortNo,
                    UserProfile.ProxySettings.WebProxy.BypassProxyOnLocal,
                    UserProfile.ProxyCredential.UserName,
                    UserProfile.ProxyCredential != null ? ((NetworkCredential)UserProfile.ProxySettings.WebProxy.Credentials).Password : "");
            }
        }

        /// <summary>
        /// Sets IsDownloadRunning before the task starts so that the loop condition holds on its
        /// first check.
        /// </summary>
        private void RefreshDownloadDetails()
        {
            if (!IsInitialized)
            {
                IsInitialized = true;
                IsDownloadRunning = true;
                IsDownloadManagerQueueEmpty = false;
                DownloadWrapper.TrackProgress();
                Task.Factory.StartNew(() =>
                    {
                        // Polls every 50 ms. The loop ends once IsDownloadRunning becomes false,
                        // which UpdateProductUpdates sets when no entry is running and
                        // CheckProductUpdates sets when the list request fails.
                        while (IsDownloadRunning)
                        {
                            System.Threading.Thread.Sleep(50);
                            CheckProductUpdates();
                        }

                        // After the loop the downloader proxy is cleared and one last poll records
                        // the final states. IsInitialized is reset last so that a later download
                        // can start a new loop.
                        UpdateDownloaderProxy(true);
                        CheckProductUpdates();
                        IsInitialized = false;
                    }
                );
            }
        }

        /// <summary>
        /// Does nothing when there are no product updates. Otherwise it fetches the download
        /// manager list. On success it updates items and the queue flag; on failure it resets every
        /// item and previous version to Pending in the default folder and stops polling.
        /// </summary>
        private void CheckProductUpdates()
        {
            if (ProductUpdates != null && ProductUpdates.Any())
            {
                // Stays 0 when no item is Running. Because it is passed by ref, the value the
                // wrapper returns is the one handed on to the items.
                double downloadUrlExpiryDateTime = 0;
                List<ProductUpdateViewDetails> lstFilteredProductUpdate = ProductUpdates.Where(prod => prod.DownloadStatus == DownloadStatus.Running).ToList();
                if (lstFilteredProductUpdate.Count > 0)
                {
                    downloadUrlExpiryDateTime = lstFilteredProductUpdate[0].DownloadUrlExpiryDateTime;
                }
                DownloadResponse<List<DownloadWrapper>> lstDownloadWrapper = DownloadWrapper.GetDownloadManagerList(ref downloadUrlExpiryDateTime, ref downloadRetryAttempt, IsDownloadRunning, false, SamConstants.LicensingPortalAddress);
                if (lstDownloadWrapper.StatusCode == DownloadStatusCode.Success && lstDownloadWrapper.ResponseContent != null)
                {
                    UpdateProductUpdates(lstDownloadWrapper.ResponseContent, downloadUrlExpiryDateTime);
                    CheckRunningDownloads(lstDownloadWrapper);
                }
                else
                {
                    foreach (ProductUpdateViewDetails item in ProductUpdates)
                    {
                        item.DownloadLocation = DownloadFolderName;
                        item.DownloadStatus = DownloadStatus.Pending;

                        foreach (ProductUpdateViewDetails previousVersionItem in item.PreviousAvailableVersionsForDownload)
                        {
                            previousVersionItem.DownloadLocation = DownloadFolderName;
                            previousVersionItem.DownloadStatus = DownloadStatus.Pending;
                        }
                    }

                    CheckRunningDownloads(lstDownloadWrapper);
                    IsDownloadRunning = false;
                }
            }
        }

        /// <summary>
        /// Keeps only the largest non-zero unit: 1 h 30 min gives "1h", 2 days 5 h gives "2d", 45 s
        /// gives "45s". Under one second gives an empty string, and TimeSpan.MaxValue gives "0s".
        /// </summary>
        private static string TimeSpanFormatter(TimeSpan timeSpan)
        {
            string formattedTime = string.Empty;

            if (timeSpan != TimeSpan.MaxValue)
            {
                if (timeSpan.Days > 0)
                {
                    formattedTime = timeSpan.Days + "d";
                }
                else if (timeSpan.Hours > 0)
                {
                    formattedTime += timeSpan.Hours + "h";
                }
                else if (timeSpan.Minutes > 0)
                {
                    formattedTime += timeSpan.Minutes + "m";
                }
                else if (timeSpan.Seconds > 0)
                {
                    formattedTime += timeSpan.Seconds + "s";
                }
            }
            else
            {
                formattedTime = "0s";
            }

            return formattedTime;
        }

        /// <summary>
        /// Maps the download manager's state names onto DownloadStatus; any other name, null
        /// included, falls through to Pending.
        /// </summary>
        private static DownloadStatus GetCurrentDownloadingStatus(string state)
        {
            switch (state)
            {
                case "NeedToPrepare":
                case "Preparing":
                case "WaitingForReconnect":
                case "Working":
                    return DownloadStatus.Running;
                case "Prepared":
                case "Pausing":
                case "Paused":
                    return DownloadStatus.Paused;
                case "Ended":
                    return DownloadStatus.Successful;
                case "EndedWithError":
                    return DownloadStatus.Failed;
            }
            return DownloadStatus.Pending;
        }

        /// <summary>
        /// Copies the wrapper entry at index onto the item: time left, transferred size, progress,
        /// expiry, status and local file. It then adjusts the status for a fully transferred pause
        /// or a missing file, and logs failures once polling has stopped.
        /// </summary>
        public void UpdateProductitem(ProductUpdateViewDetails item, List<DownloadWrapper> lstDownloadWrapper, double downloadURLExpiry, int index)
        {
            item.DownloadTimeLeft = TimeSpanFormatter(lstDownloadWrapper[index].TimeLeft);

            // While the entry is still preparing, the size text shows a retrieving message instead
            // of the byte count.
            if (lstDownloadWrapper[index].State == "NeedToPrepare" || lstDownloadWrapper[index].State == "Preparing")
            {
                item.DownloadedFileSize = Resource.SAM_DOWNLOAD_RETRIEVING;
            }
            else
            {
                item.DownloadedFileSize = lstDownloadWrapper[index].Transferred;
            }

            item.DownloadUrlExpiryDateTime = downloadURLExpiry;
            item.DownloadProgress = lstDownloadWrapper[index].Progress;
            // Becomes true only when the state maps to Failed and ForcedDownloadFail is true;
            // otherwise the earlier value is kept. Thanks to the && short-circuit, .Value is read
            // only for failed states.
            this.forceFailed = (GetCurrentDownloadingStatus(lstDownloadWrapper[index].State) == DownloadStatus.Failed && lstDownloadWrapper[index].ForcedDownloadFail.Value) ? lstDownloadWrapper[index].ForcedDownloadFail.Value : forceFailed;
            // The raw state text is compared with the enum names "Paused" and "Failed". For
            // example, state "Paused" becomes Failed when forceFailed is true and stays Paused
            // when it is false.
            item.DownloadStatus = (lstDownloadWrapper[index].State == DownloadStatus.Paused.ToString() || lstDownloadWrapper[index].State == DownloadStatus.Failed.ToString()) && forceFailed ? DownloadStatus.Failed : GetCurrentDownloadingStatus(lstDownloadWrapper[index].State);
            item.DownloadLocation = lstDownloadWrapper[index].LocalFile;

            // A paused entry whose downloaded size equals the expected size counts as complete and
            // is marked Successful.
            if (item.DownloadFileSize == item.DownloadedFileSize && item.DownloadStatus == DownloadStatus.Paused)
            {
                item.DownloadStatus = DownloadStatus.Successful;
                LogWriter.Info("ViewModel.UpdateInventoryViewModel.CheckDownloads", "Download {0} for {1}  {2} on {3}", lstDownloadWrapper[index].State, item.ProductDisplayName, item.ProductVersion, DateTime.Now);
            }

            // A success whose file is no longer on disk is reset to Pending in the default folder,
            // and its manager entry is cancelled so it can be downloaded again.
            if (!File.Exists(item.DownloadLocation) && item.DownloadStatus == DownloadStatus.Successful)
            {
                item.DownloadLocation = DownloadFolderName;
                item.DownloadStatus = DownloadStatus.Pending;
                DownloadWrapper.CancelDownload(new DownloadEventArgs
                {
                    BaseProductName = item.ProductName,
                    BaseProductVersion = item.ProductVersion,
                    BaseProductDisplayName = item.ProductDisplayName,
                    PackageCdnUrl = item.PackageCdnUrl
                });
            }

            // The failure reason is shown only after polling has stopped. When LastError is null,
            // the log text depends on whether the machine is online.
            if (item.DownloadStatus == DownloadStatus.Failed && !IsDownloadRunning)
            {
                DownloadFailedReason = UserNotification.GetNotification(((int)DownloadStatusCode.DownloadFailed).ToString(), false);
                DownloadWrapper lastDownloadWrapper = lstDownloadWrapper[index];
                if (AppHelper.IsInternetConnected())
                {
                    LogWriter.Error("ViewModel.UpdateInventoryViewModel.CheckDownloads", "Download {0} for {1} {2} on {3}. {4}"
                        , lastDownloadWrapper.State, item.ProductDisplayName, item.ProductVersion, DateTime.Now, lastDownloadWrapper.LastError == null ? "An unknown error occured." : lastDownloadWrapper.LastError.Message);
                }
                else
                {
                    LogWriter.Error("ViewModel.UpdateInventoryViewModel.CheckDownloads", "Download {0} for {1} {2} on {3}. {4}"
                        , lastDownloadWrapper.State, item.ProductDisplayName, item.ProductVersion, DateTime.Now, lastDownloadWrapper.LastError == null ? "No Internet Connectivity found on User Machine." : lastDownloadWrapper.LastError.Message);
                }
            }
        }

        /// <summary>
        /// Finds the manager entry whose ExtendedProperties match this item's name and version. An
        /// expiry of 0 falls back to the item's stored expiry. When no entry matches, the item goes
        /// back to Pending in the default folder.
        /// </summary>
        public void CheckDownloads(ProductUpdateViewDetails item, List<DownloadWrapper> lstDownloadWrapper, double downloadURLExpiry)
        {
            Dictionary<string, object> extendedProperties = new Dictionary<string, object>
            {
                { "ProductName", item.ProductName },
                { "ProductVersion", item.ProductVersion }
            };

            if (downloadURLExpiry == 0)
            {
                downloadURLExpiry = item.DownloadUrlExpiryDateTime;
            }

            int index = lstDownloadWrapper.FindIndex(a => DownloadHelper.IsParameterEquals(a.ExtendedProperties, extendedProperties));

            if (index > -1)
            {
                UpdateProductitem(item, lstDownloadWrapper, downloadURLExpiry, index);
            }
            else
            {
                item.DownloadLocation = DownloadFolderName;
                item.DownloadStatus = DownloadStatus.Pending;
            }

            // Runs on the polling thread: a download that finishes while polling is active goes
            // straight to extraction and launch.
            if (item.DownloadStatus == DownloadStatus.Successful && IsDownloadRunning)
            {
                ExtractAndLaunchInstaller(item);
            }
        }

        /// <summary>
        /// Checks each item and its previous versions against the same list. If no entry maps to
        /// Running, polling stops; for example, a list whose entries are all "Ended" ends the loop
        /// after this pass.
        /// </summary>
        private void UpdateProductUpdates(List<DownloadWrapper> lstDownloadWrapper, double downloadURLExpiry)
        {
            foreach (ProductUpdateViewDetails item in ProductUpdates)
            {
                CheckDownloads(item, lstDownloadWrapper, downloadURLExpiry);
                foreach (ProductUpdateViewDetails localItem in item.PreviousAvailableVersionsForDownload)
                {
                    CheckDownloads(localItem, lstDownloadWrapper, downloadURLExpiry);
                }

            }
            if (lstDownloadWrapper.Where(r => GetCurrentDownloadingStatus(r.State) == DownloadStatus.Running).ToList().Count == 0)
            {
                IsDownloadRunning = false;
            }
        }

        /// <summary>
        /// Entries that are Ended, or Prepared with every byte transferred, count as finished; if
        /// none remain, the queue is reported empty.
        /// </summary>
        private void CheckRunningDownloads(DownloadResponse<List<DownloadWrapper>> lstDownloadWrapper)
        {
            if (lstDownloadWrapper.ResponseContent == null)
            {
                IsDownloadManagerQueueEmpty = true;
                return;
            }

        List<DownloadWrapper> lstRunningDownloads = lstDownloadWrapper.ResponseContent.Where(q => q.State != "Ended" && !(q.State == "Prepared" && q.FileSize == q.Transferred)).ToList();
            if (lstRunningDownloads.Count == 0)
            {
                IsDownloadManagerQueueEmpty = true;
                return;
            }
            CheckActiveProducts(lstRunningDownloads);
        }

        /// <summary>
        /// Looks only at the first unfinished entry. If it matches neither a shown product nor one
        /// of its previous versions, that entry is cancelled and the queue is reported empty.
        /// </summary>
        private void CheckActiveProducts(List<DownloadWrapper> lstRunningDownloads)
        {
            bool isMatch = ProductUpdates.Any(p => (p.ProductName == lstRunningDownloads[0].BaseProductName && p.ProductVersion == lstRunningDownloads[0].BaseProductVersion) || p.PreviousAvailableVersionsForDownload.Any(pa => pa.ProductName == lstRunningDownloads[0].BaseProductName && pa.ProductVersion == lstRunningDownloads[0].BaseProductVersion));
            IsDownloadManagerQueueEmpty = !isMatch;
            if (!isMatch)
            {
                DownloadWrapper.CancelDownload(new DownloadEventArgs
                {
                    PackageCdnUrl = lstRunningDownloads[0].ResourceFileUrl,
                    BaseProductName = lstRunningDownloads[0].BaseProductName,
                    BaseProductVersion = lstRunningDownloads[0].BaseProductVersion
                });
            }
        }

        /// <summary>
        /// Whether the user picks a folder comes from the AllowUserSelectionForDownload setting,
        /// defaulting to false; this path is never a retry.
        /// </summary>
        private void StartDownload(object product)
        {
            StartDownload(product, AppSettings.GetBoolValue("AllowUserSelectionForDownload", false), false);
        }

        /// <summary>
        /// Works only on a ProductUpdateViewDetails and only when no other operation is running.
        /// ProductUpdates is replaced by a one-item collection, so polling follows this product
        /// alone.
        /// </summary>
        private void StartDownload(object product, bool selectLocation, bool IsRetryDownload)
        {
            if (product != null && !IsDownloadOperationRunning)
            {
                IsDownloadOperationRunning = true;
                if (!(product is ProductUpdateViewDetails))
                {
                    IsDownloadOperationRunning = false;
                    ErrorMessage = Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR;
                    return;
                }

                ProductUpdateViewDetails productUpdateViewDetails = (ProductUpdateViewDetails)product;
                ProductUpdates = new ObservableCollection<ProductUpdateViewDetails>(new List<ProductUpdateViewDetails> { productUpdateViewDetails });

                // The proxy check uses the product's marketing URL as the request target.
                CheckProxyAuthentication(productUpdateViewDetails.MarketingUrl);

                // A required proxy that still has no credential after the prompt cancels the
                // start.
                if (UserProfile.ProxySettings != null && UserProfile.ProxySettings.IsProxyRequired && UserProfile.ProxyCredential == null)
                {
                    IsDownloadOperationRunning = false;
                    return;
                }

                UpdateDownloaderProxy(false);

                if (IsInternetConnected())
                {
                    // Path.Combine with a single argument returns it unchanged, so the name is
                    // "Name Version", for example "Tool 2.1".
                    string fileName = Path.Combine(string.Join(" ", productUpdateViewDetails.ProductName, productUpdateViewDetails.ProductVersion));

                    if (selectLocation)
                    {
                        Forms.FolderBrowserDialog dlg = new Forms.FolderBrowserDialog();
                        dlg.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) + "\\Downloads";
                        Forms.DialogResult result = dlg.ShowDialog();

                        if (result == Forms.DialogResult.OK)
                        {
                            // With folder "D:\dl" the target becomes "D:\dl\Tool 2.1.zip".
                            productUpdateViewDetails.DownloadLocation = string.Format("{0}{1}{2}.zip", dlg.SelectedPath, "\\", fileName);
                        }
                        else
                        {
                            IsDownloadOperationRunning = false;
                            return;
                        }
                    }

                    // On a fresh start without a folder prompt, the file name is appended to the
                    // item's current DownloadLocation, which must therefore hold a folder; a retry
                    // keeps the full path set earlier.
                    if (!IsRetryDownload)
                    {
                        if (!selectLocation)
                        {
                            productUpdateViewDetails.DownloadLocation = string.Format("{0}{1}{2}.zip", productUpdateViewDetails.DownloadLocation, "\\", fileName);
                        }
                    }
                    else if (Directory.Exists(fileName))
                    {
                        Directory.Delete(fileName, true);
                        LogWriter.Info("UpdateInventoryViewModel.DeleteExistingFile", "Delete the existing file before retrying the download.");
                    }

                    // Cleared so that a forced failure from an earlier attempt does not mark the
                    // new download as Failed.
                    forceFailed = false;
                    // Queueing and starting run on a worker task; StartDownloadProcess clears
                    // IsDownloadOperationRunning when it finishes.
                    Task.Factory.StartNew(() =>
                    {
                        StartDownloadProcess(productUpdateViewDetails);
                    });
                }
                else
                {
                    LogWriter.Info("UpdateInventoryViewModel.StartDownload", "No Internet Connectivity found on User Machine.");
                    IsDownloadOperationRunning = false;
                }
                // Set on every path that reaches here, including when there is no internet
                // connection.
                productUpdateViewDetails.IsEventHandlerAttached = true;
            }
        }

        /// <summary>
        /// Queueing counts as successful for both Success and QueueDownloaded. A successful start
        /// begins polling. Either failure marks the product Failed and sets a reason looked up from
        /// the status code; the operation flag is cleared at the end in every case.
        /// </summary>
        private void StartDownloadProcess(ProductUpdateViewDetails product)
        {
            DownloadResponse<DownloadWrapper> response = downloadWrapper.AddDownloadItemToQueue(product.ProductName, product.ProductVersion, product.ProductDisplayName, product.PackageCdnUrl, product.DownloadLocation, DownloadSegments);
            if (response.StatusCode == DownloadStatusCode.Success || response.StatusCode == DownloadStatusCode.QueueDownloaded)
            {
                DownloadResponse<string> res = downloadWrapper.StartDownload(new DownloadEventArgs
                {
                    PackageCdnUrl = product.PackageCdnUrl,
                    BaseProductName = product.ProductName,
                    BaseProductVersion = product.ProductVersion,
                    BaseProductDisplayName = product.ProductDisplayName
                });

                if (res.StatusCode == DownloadStatusCode.Success)
                {
                    RefreshDownloadDetails();
                }
                else
                {
                    product.DownloadStatus = DownloadStatus.Failed;
                    DownloadFailedReason = UserNotification.GetNotification(((int)res.StatusCode).ToString(), false);
                }
            }
            else
            {
                product.DownloadStatus = DownloadStatus.Failed;
                DownloadFailedReason = UserNotification.GetNotification(((int)response.StatusCode).ToString(), false);
                IsDownloadManagerQueueEmpty = false;
            }

            IsDownloadOperationRunning = false;
        }

        /// <summary>
        /// Cancels any unfinished download of the product, then restarts it as a retry without
        /// asking for a folder.
        /// </summary>
        private void RetryDownload(object product)
        {
            if (product != null)
            {
                CancelDownload(product);
                StartDownload(product, false, true);
            }
        }

        /// <summary>
        /// Expects a non-null ProductUpdateViewDetails; the cast and the status read throw
        /// otherwise. A Successful download whose file exists is left alone, and anything else is
        /// reset to Pending and cancelled.
        /// </summary>
        private void CancelDownload(object product)
        {
            ProductUpdateViewDetails item = (ProductUpdateViewDetails)product;

            if (item.DownloadStatus != DownloadStatus.Successful || !File.Exists(item.DownloadLocation))
            {
                item.DownloadStatus = DownloadStatus.Pending;
                DownloadWrapper.CancelDownload(new DownloadEventArgs
                {
                    BaseProductName = item.ProductName,
                    BaseProductVersion = item.ProductVersion,
                    BaseProductDisplayName = item.ProductDisplayName,
                    PackageCdnUrl = item.PackageCdnUrl
                });
            }
        }

        /// <summary>
        /// Works only on a ProductUpdateViewDetails and only when no other operation is running.
        /// The previous error message is cleared, and the installer is launched only if extraction
        /// succeeds.
        /// </summary>
        private void ExtractAndLaunchInstaller(object product)
        {
            if (product != null && !IsDownloadOperationRunning)
            {
                IsDownloadOperationRunning = true;

                if (!(product is ProductUpdateViewDetails))
                {
                    IsDownloadOperationRunning = false;
                    ErrorMessage = Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR;
                    return;
                }

                ProductUpdateViewDetails productUpdateViewDetails = (ProductUpdateViewDetails)product;
                ErrorMessage = string.Empty;

                if (ExtractInstaller(productUpdateViewDetails))
                {
                    LaunchInstaller(productUpdateViewDetails);
                }
            }
        }

        /// <summary>
        /// Extracts into a folder next to the zip named after it without the extension; for example
        /// "D:\dl\Tool 2.1.zip" goes to "D:\dl\Tool 2.1". An existing folder is reused without
        /// extracting again. Any exception sets the error state and returns false.
        /// </summary>
        private bool ExtractInstaller(ProductUpdateViewDetails productUpdateViewDetails)
        {
            string installerZipFilePath = productUpdateViewDetails.DownloadLocation;
            string installerLocation = Path.GetDirectoryName(installerZipFilePath);

            try
            {
                string folderName = Path.GetFileNameWithoutExtension(installerZipFilePath);
                installerLocation = Path.Combine(installerLocation, folderName);

                if (!Directory.Exists(installerLocation))
                {
                    ZipFile.ExtractToDirectory(installerZipFilePath, installerLocation);
                }

                return true;
            }
            catch (Exception ex)
            {
                ErrorMessage = Resource.SAM_ZipExtractionFailed;
                LogWriter.Error("ViewModel.UpdateNotificationDialogViewModel.ExtractInstaller", ex.Message);
                IsDownloadOperationRunning = false;
                IsInstallerLaunchedFailed = true;
                return false;
            }
        }

        /// <summary>
        /// Rebuilds the same extraction folder path as ExtractInstaller and searches it and all
        /// subfolders for the installer executable, taking the first match.
        /// </summary>
        private void LaunchInstaller(ProductUpdateViewDetails productUpdateViewDetails)
        {
            string installerZipFilePath = productUpdateViewDetails.DownloadLocation;
            string installerLocation = Path.GetDirectoryName(installerZipFilePath);
            string folderName = Path.GetFileNameWithoutExtension(installerZipFilePath);
            installerLocation = Path.Combine(installerLocation, folderName);
            string installerFilename = "SoftwareActivationManager.exe";
            string installerFilePath = Directory.GetFiles(installerLocation, installerFilename, SearchOption.AllDirectories).FirstOrDefault();

            if (string.IsNullOrEmpty(installerFilePath))
            {
                ErrorMessage = Resource.SAM_InstallerLaunchFailed;
                LogWriter.Error("ViewModel.UpdateNotificationDialogViewModel.LaunchInstaller", string.Format("{0} not found at Location: {1}."
                    , installerFilename, installerLocation));
                IsDownloadOperationRunning = false;
                IsInstallerLaunchedFailed = true;
                return;
            }

            try
            {
                // The installer starts only after all three services are confirmed stopped. If the
                // process starts, this application exits with code 0.
                if (AreServicesStopped())
                {
                    Process startInstaller = new Process();
                    startInstaller.StartInfo.FileName = installerFilePath;

                    if (startInstaller.Start())
                    {
                        Environment.Exit(0);
                    }
                }
                else
                {
                    ErrorMessage = Resource.SAM_InstallerLaunchFailed;
                    LogWriter.Error("ViewModel.UpdateNotificationDialogViewModel.LaunchInstaller", Resource.SAM_InstallerLaunchFailed);
                    IsDownloadOperationRunning = false;
                    IsInstallerLaunchedFailed = true;
                }
            }
            catch (Exception ex)
            {
                ErrorMessage = Resource.SAM_InstallerLaunchFailed;
                LogWriter.Error("ViewModel.UpdateNotificationDialogViewModel.LaunchInstaller", ex.Message);
                IsDownloadOperationRunning = false;
                IsInstallerLaunchedFailed = true;
            }
        }

        /// <summary>
        /// Runs on a thread pool task. A service that is missing or already stopped counts as
        /// stopped. Otherwise Stop is sent unless a stop is already pending, and the wait lasts up
        /// to 10 seconds; a timeout or any other exception is logged and returns false.
        /// </summary>
        private Task<bool> StopService(string serviceName)
        {
            return Task.Run(() =>
            {
                bool isServiceStopped = false;

                try
                {
                    TimeSpan timeOut = TimeSpan.FromMilliseconds(10000);

                    ServiceController service = ServiceController.GetServices().FirstOrDefault(s => string.Equals(s.ServiceName, serviceName, StringComparison.OrdinalIgnoreCase));
                    if (service != null && service.Status != ServiceControllerStatus.Stopped)
                    {
                        if (service.Status != ServiceControllerStatus.StopPending)
                        {
                            service.Stop();
                        }
                        service.WaitForStatus(ServiceControllerStatus.Stopped, timeOut);
                    }

                    isServiceStopped = true;
                }
                catch (Exception ex)
                {
                    isServiceStopped = false;
                    LogWriter.Error("ViewModel.UpdateNotificationDialogViewModel.StopSMServices", string.Format("{0}:{1}", serviceName, ex.Message));
                }

                return isServiceStopped;
            });
        }

        /// <summary>
        /// Stops the three services in parallel and blocks the caller on Task.WhenAll(...).Result.
        /// Any single false result makes the whole check false, and the installer is then not
        /// started.
        /// </summary>
        private bool AreServicesStopped()
        {
            var servicesNameList = new List<string>
            {
                "JALBERIOProductUpdateService",
                "JALBERIOLicenseService",
                "JALBERIONextGenLicenseService"
            };

            Task<bool>[] tasks = new Task<bool>[]
            {
                StopService(servicesNameList[0]),
                StopService(servicesNameList[1]),
                StopService(servicesNameList[2])
            };

            var areServicesStopped = Task.WhenAll(tasks).Result;

            if (areServicesStopped.Any(x => x == false))
            {
                return false;
            }

            LogWriter.Info("ViewModel.UpdateNotificationDialogViewModel.StopSMServices", "Services have been stopped successfully");

            return true;
        }
    }
}
