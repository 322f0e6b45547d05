/*
 * Lists product updates on the update screen and drives their downloads. The product list is built
 * from the update manager's product data and licensing feature lookups. Start, pause, resume and
 * cancel go through DownloadWrapper, and a background loop copies the download manager queue's
 * state onto the rows. The constructor wires power-mode and timer events, probes the update and
 * license services, then loads data through LoadUpdateData. Several fields are shared across these
 * paths: isdownloadOperationRunning blocks overlapping download commands, IsInitialized and
 * IsDownloadRunning start and stop the polling loop, and ForceFailed stays set across polls. Proxy
 * settings and credentials kept in UserProfile feed downloads, refreshes and marketing-note
 * fetches.
 */
using TimerServiceControl;
using Evvedor.Common.Configuration;
using Evvedor.Common.Dto.Common;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Common.Logging;
using Evvedor.Downloader;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Comparer;
using Evvedor.Ui.Common;
using Evvedor.Ui.Constants;
using Evvedor.Ui.EventManager;
using Evvedor.Ui.Events;
using Evvedor.Ui.ExternalInterface.ApiBase;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.ExternalInterface.Updates;
using Evvedor.Ui.ExternalInterface.Updates.Models;
using Evvedor.Ui.Model;
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using DownloadStatus = Evvedor.Ui.Model.DownloadStatus;
using Product = Evvedor.Ui.ExternalInterface.Updates.Models.Product;
using Resource = Evvedor.Ui.Properties.Resource;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// The UpdateInventoryViewModel class
    /// </summary>
    public class UpdateInventoryViewModel : ViewModelBase
    {
        /// <summary>
        /// True if the download was forced to fail
        /// </summary>
        private bool ForceFailed;

        /// <summary>
        /// The license manager
        /// </summary>
        private readonly ILicenseManager licenseManager;

        /// <summary>
        /// Instance used for AddDownloadItemToQueue and StartDownload; pausing, cancelling, proxy
        /// setup, queue reads and progress tracking go through static DownloadWrapper members
        /// instead.
        /// </summary>
        private readonly DownloadWrapper downloadWrapper;

        /// <summary>
        /// Collection of product update
        /// </summary>
        private ObservableCollection<ProductUpdateViewDetails> productUpdates;

        /// <summary>
        /// The selected product update
        /// </summary>
        private ProductUpdateViewDetails selectedProductUpdate;

        /// <summary>
        /// To get the scheduler status
        /// </summary>
        private bool isSchedulerUpdateFailed;

        /// <summary>
        /// To get reason of download failure
        /// </summary>
        private string downloadFailedReason;

        /// <summary>
        /// To check download operation running
        /// </summary>
        private bool isDownloadRunning;

        /// <summary>
        /// To check refresh operation running
        /// </summary>
        private bool isRefreshRunning;

        /// <summary>
        /// To track the download retry attempts
        /// </summary>
        private int downloadRetryAttempt;

        /// <summary>
        /// True if the start,cancel or pause download operation running
        /// </summary>
        private bool isdownloadOperationRunning;

        /// <summary>
        /// Flag to indicate wheather online licensing is enabled or not
        /// </summary>
        private bool isOnlineSettingNone;

        /// <summary>
        /// Replaced by every successful run of GetProductUpdateViewDetails and read by
        /// LatestSMProductUpdateViewDetails. The constructor sets it to an empty list, and a failed
        /// build leaves the previous list in place.
        /// </summary>
        private IList<ProductUpdateViewDetails> latestProductUpdateViewDetails;

        /// <summary>
        /// Checks whether the Download manager list is empty
        /// </summary>
        private bool isDownloadManagerQueueEmpty;

        /// <summary>
        /// Declare product downloading status message
        /// </summary>
        private string productDownloadingStatusMessage;

        /// <summary>
        /// Flag to indicate wheather online licensing is enabled or not
        /// </summary>
        public bool IsOnlineSettingNone
        {
            get
            {
                return isOnlineSettingNone;
            }

            set
            {
                isOnlineSettingNone = value;
                this.OnPropertyChanged("IsOnlineSettingNone");
            }
        }

        /// <summary>
        /// Returns a newer update for one fixed product name, or null when there is none.
        /// </summary>
        public ProductUpdateViewDetails LatestSMProductUpdateViewDetails
        {
            get
            {
                // FirstOrDefault gives null when no row carries that product name, which leads to
                // the else branch.
                var SM = latestProductUpdateViewDetails.FirstOrDefault(x => x.ProductName == "SoftwareManager");
                if(SM != null)
                {
                    VersionCompare version = new VersionCompare();
                    // The row is returned only when VersionCompare ranks its version above
                    // InstalledSMVersion. For example, a row version of 5.2 against an installed
                    // 5.1 compares greater than zero and returns the row. Equal or older versions
                    // return null, so the caller sees "nothing to offer".
                    if (version.Compare(SM.ProductVersion, new VersionUtility().InstalledSMVersion.ToString()) > 0)
                    {
                        return SM;
                    } else return null;
                }
                else
                {
                    // SM is null on this branch, so this returns null.
                    return SM;
                }
                
            }
        }

        /// <summary>
        /// Gets download segment configured in the settings
        /// </summary>
        public int DownloadSegments
        {
            get
            {
                // A missing setting comes back as an empty string.
                var segments = AppSettings.GetStringValue("DownloadSegments", string.Empty);
                // The TryParse result is ignored. An empty or non-numeric value leaves segment at
                // 0, and that 0 is passed on to AddDownloadItemToQueue as the segment count.
                int.TryParse(segments, out int segment);
                return segment;
            }
        }

        /// <summary>
        /// Gets download folder name
        /// </summary>
        public string DownloadFolderName
        {
            get
            {
                var downloadPath = AppSettings.GetStringValue("DownloadFolderName", string.Empty);
                // Plain concatenation inserts no separator, so the configured value must begin
                // with one to form a subfolder. For example, a CommonApplicationData path plus
                // "\Updates" gives that path followed by "\Updates".
                return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + downloadPath;
            }
        }

        /// <summary>
        /// Initializes a new instance of the UpdateInventoryViewModel class
        /// </summary>
        public UpdateInventoryViewModel()
        {
            // Commands are created before the try block, so the view's bindings exist even when
            // the service calls below throw.
            InitializeBaseCommand();
            downloadWrapper = new DownloadWrapper();
            try
            {
                licenseManager = new LicensingManager();
                latestProductUpdateViewDetails = new List<ProductUpdateViewDetails>();
                // On suspend, all downloads are paused and the rows are re-synced; on resume, only
                // a re-sync happens.
                Microsoft.Win32.SystemEvents.PowerModeChanged += OnPowerModeChanged;
                RegisterProtocols();
                // The timer service raises the two events subscribed next: one re-checks scheduler
                // failures and one reloads the product list.
                TimerService.StartSchedulerUpdatationStatusTimer();
                TimerService.RefreshSchedulerFailedProductStatus += TimerService_CheckIsSchedulerFailedStatus;
                TimerService.RefreshProductUpdate += TimerService_RefreshProductUpdate;
                // Starts in the "nothing queued" state until a queue check or a started download
                // says otherwise.
                IsDownloadManagerQueueEmpty = true;
                // Data loads only when the update service answers. The proxy credential check runs
                // first, and only when online licensing is on and the license service also
                // answers.
                if (CheckUpdateServiceRunning())
                {
                    if (UserProfile.IsOnlineLicensingEnabled && CheckLicenseServiceRunning())
                    {
                        this.CheckProxyAuthentication(SamConstants.LicensingPortalAddress);
                    }

                    LoadUpdateData();
                }
            }
            catch (ApiException ex)
            {
                // Only ApiException is turned into an error dialog; other exceptions leave the
                // constructor.
                HandleApiException(ex);
            }
        }

        /// <summary>
        /// Handle data on load for update view
        /// </summary>
        private void LoadUpdateData()
        {
            // CheckLicenseServiceRunning shows its own error dialog on failure, so each reload can
            // show that dialog again while the service is down.
            var isLicenseServiceRunning = CheckLicenseServiceRunning();
            if (UserProfile.IsOnlineLicensingEnabled && isLicenseServiceRunning)
            {
               
                ProductUpdates = GetProductUpdates();
                this.CheckProductUpdates();
                this.IsOnlineSettingNone = false;
                UpdateIsSchedulerFailedStatus();
                // Marketing notes are fetched on a thread-pool task. Rows appear first, and each
                // HTMLFlowDocument fills in as its download finishes.
                Task.Factory.StartNew(() => LoadMarketingNotes());
            }
            else if (!isLicenseServiceRunning)
            {
                // License service down: an empty list is shown, and the offline-settings state is
                // not used.
                ProductUpdates = new ObservableCollection<ProductUpdateViewDetails>();
                this.IsOnlineSettingNone = false;
            }
            else
            {
                // Online licensing is turned off: the list is cleared to null and
                // IsOnlineSettingNone switches the view to its no-online-setting state.
                IsSchedulerUpdateFailed = false;
                ProductUpdates = null;
                this.IsOnlineSettingNone = true;
            }
        }

        /// <summary>
        /// Check whether License Service running
        /// </summary>
        /// <returns>returns true or fals</returns>
        public bool CheckLicenseServiceRunning()
        {
            // Starts as true, so only an exception from the probe below reports the service as
            // down.
            var result = true;

            try
            {
                LicensingManager objLicenseManager = new LicensingManager();
                // The system-ID call serves only as a probe; its return value is discarded.
                objLicenseManager.GetSystemId();
            }
            catch (Exception e)
            {
                // Any exception counts as "not running": it is logged, shown in an error dialog,
                // and the method returns false.
                LogWriter.Info("LicenseInventoryViewModel.GetLicenses ", "Exception occurred on CLC call, response code {0} received for {1}.", e.Message, "GetAllLicenses");
                NotificationDialog nofiticationDialog = new NotificationDialog(Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(e.Message, false), UiHelper.DialogType.Error);
                nofiticationDialog.ShowMessage();
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Check whether Update Service running
        /// </summary>
        /// <returns>returns true or fals</returns>
        public bool CheckUpdateServiceRunning()
        {
            // Starts as true; only an ApiException from the probe flips it to false.
            var result = true;
            try
            {
                ProductUpdateManager objUpdateManager = new ProductUpdateManager();
                // Proxy details are requested only to see whether the update service answers.
                // Exceptions other than ApiException propagate to the caller.
                objUpdateManager.GetProxyDetails();
            }
            catch (ApiException ex)
            {
                this.HandleApiException(ex);
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Method fires when the computer changes between suspended and running operation.It pauses all downloads if system enters suspend state.And again checks for the downloaded products if it resumes.
        /// </summary>
        /// <param name="sender">objecte sender</param>
        /// <param name="e">event argument</param>
        private void OnPowerModeChanged(object sender, Microsoft.Win32.PowerModeChangedEventArgs e)
        {
            if (e.Mode == Microsoft.Win32.PowerModes.Suspend)
            {
                // All queued downloads are paused before the system suspends.
                // RefreshDownloadDetails then polls the queue so the rows show Paused.
                DownloadWrapper.PauseAllDownload();
                this.RefreshDownloadDetails();
            }
            else if (e.Mode == Microsoft.Win32.PowerModes.Resume)
            {
                // Resume only re-syncs the rows; paused downloads stay paused until the user
                // resumes them.
                this.RefreshDownloadDetails();
            }
        }

        /// <summary>
        /// Method fires when the product updates should be refreshed. It reloads the updates, or marks the refresh as pending while other windows are open.
        /// </summary>
        /// <param name="sender">objecte sender</param>
        /// <param name="e">event argument</param>
        private void TimerService_RefreshProductUpdate(object sender, RefreshProductUpdateEventArgs e)
        {
            // Reloads only when the main window owns no other windows, so an open dialog never has
            // the list swapped underneath it.
            if (Application.Current.MainWindow.OwnedWindows.Count.Equals(0))
            {
                // Shows the busy cursor for the length of the reload.
                UiHelper.SetBusyState();
                try
                {
                    LoadUpdateData();
                }
                catch (ApiException ex)
                {
                    HandleApiException(ex);
                }

                // The pending flag is cleared even when the reload threw, so a failed reload is
                // not retried through this flag.
                TimerService.RefreshProductUpdatePending = false;
            }
            else
            {
                // Reload is deferred; the flag stays on TimerService for the next attempt.
                TimerService.RefreshProductUpdatePending = true;
            }
        }

        /// <summary>
        /// Method fires when the scheduler failed status should be checked. It updates the scheduler failed status.
        /// </summary>
        /// <param name="sender">objecte sender</param>
        /// <param name="e">event argument</param>
        private void TimerService_CheckIsSchedulerFailedStatus(object sender, RefreshProductUpdateEventArgs e)
        {
            try
            {
                // Any ApiException from the status query becomes an error dialog instead of
                // escaping the timer callback.
                UpdateIsSchedulerFailedStatus();
            }
            catch (ApiException ex)
            {
                HandleApiException(ex);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the IsInitialized value changed.
        /// True if IsInitialized value changed
        /// </summary>
        public bool IsInitialized { get; set; }

        /// <summary>
        /// Gets or sets start download command
        /// </summary>
        public ICommand StartDownloadCommand { get; set; }

        /// <summary>
        /// Gets or sets display marketing setting
        /// </summary>
        public ICommand DisplayMarketingNoteCommand { get; set; }

        /// <summary>
        /// Gets or sets cancel download command
        /// </summary>
        public ICommand CancelDownloadCommand { get; set; }

        /// <summary>
        /// Gets or sets pause download command
        /// </summary>
        public ICommand PauseDownloadCommand { get; set; }

        /// <summary>
        /// Gets or sets resume download command
        /// </summary>
        public ICommand ResumeDownloadCommand { get; set; }

        /// <summary>
        /// Gets or sets refresh license and update setting 
        /// </summary>
        public ICommand RefreshUpdateLicenseCommand { get; set; }

        /// <summary>
        /// Gets or sets refresh after failed settings
        /// </summary>
        public ICommand FailedRefreshCommand { get; set; }

        /// <summary>
        /// Gets or sets open downloaded file  
        /// </summary>
        public ICommand OpenDownloadFileCommand { get; set; }

        /// <summary>
        /// Gets or sets open url in browser setting
        /// </summary>
        public ICommand OpenLicenseRequiredUrlInBrowserCommand { get; set; }

        /// <summary>
        /// Gets or sets open release notes url in browser setting
        /// </summary>
        public ICommand OpenReleaseNotesUrlInBrowserCommand { get; set; }

        /// <summary>
        /// Gets or sets download failed reason
        /// </summary>
        public string DownloadFailedReason
        {
            // The getter returns the last message set by a failed pause, resume or start.
            get
            {
                return downloadFailedReason;
            }

            set
            {
                // Assigned from background tasks as well as from the UI thread.
                downloadFailedReason = value;
                this.OnPropertyChanged("DownloadFailedReason");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether is download running
        /// </summary>
        public bool IsDownloadRunning
        {
            // The polling loop in RefreshDownloadDetails exits as soon as this turns false.
            get
            {
                return isDownloadRunning;
            }
            set
            {
                isDownloadRunning = value;
                // Mirrored into UserProfile so code outside this view model can see that a
                // download is active.
                UserProfile.IsDownloadRunning = value;
                OnPropertyChanged("IsDownloadRunning");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether refresh operation is running
        /// </summary>
        public bool IsRefreshRunning
        {
            get
            {
                return isRefreshRunning;
            }
            // Setting this property, unlike setting the field directly, also updates UserProfile
            // and raises change notification.
            set
            {
                isRefreshRunning = value;
                // Mirrored into UserProfile so other parts of the UI can see that a refresh is
                // running.
                UserProfile.IsRefreshRunning = value;
                OnPropertyChanged("IsRefreshRunning");
            }
        }

        /// <summary>
        /// Gets or sets is scheduler status failed
        /// </summary>
        public bool IsSchedulerUpdateFailed
        {
            get
            {
                return isSchedulerUpdateFailed;
            }

            set
            {
                // The view reads this to show or hide the scheduler-failure indicator that
                // FailedRefreshCommand acts on.
                isSchedulerUpdateFailed = value;
                this.OnPropertyChanged("IsSchedulerUpdateFailed");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the download manager queue is empty
        /// </summary>
        public bool IsDownloadManagerQueueEmpty
        {
            get
            {
                return isDownloadManagerQueueEmpty;
            }
            set
            {
                // True means no download in the queue matches a shown row. CheckRunningDownloads,
                // CancelDownload, StartDownloadProcess and RefreshDownloadDetails all set it.
                isDownloadManagerQueueEmpty = value;
                this.OnPropertyChanged("IsDownloadManagerQueueEmpty");
            }
        }

        /// <summary>
        /// Gets or sets the product update
        /// </summary>
        public ObservableCollection<ProductUpdateViewDetails> ProductUpdates
        {
            get { return productUpdates; }
            // Replacing the whole collection raises one notification; LoadUpdateData relies on
            // this instead of editing the rows in place.
            set { productUpdates = value; this.OnPropertyChanged("ProductUpdates"); }
        }

        /// <summary>
        /// Gets or sets product in update selected
        /// </summary>
        public ProductUpdateViewDetails SelectedProductUpdate
        {
            get { return selectedProductUpdate; }
            set { selectedProductUpdate = value; this.OnPropertyChanged("SelectedProductUpdate"); }
        }

        /// <summary>
        /// Gets or sets product downloading or paused by admin status message
        /// </summary>
        public string ProductDownloadingStatusMessage
        {
            get { return productDownloadingStatusMessage; }
            // The view binds button tooltips to this value; SetDownloadStatusToolTipMessage is the
            // usual writer.
            set { productDownloadingStatusMessage = value; this.OnPropertyChanged("ProductDownloadingStatusMessage"); }
        }

        /// <summary>
        /// Method to Initialize base commands
        /// </summary>
        private void InitializeBaseCommand()
        {
            // Each command receives the view's command parameter: a ProductUpdateViewDetails row
            // for the download and dialog commands, a URL string for release notes, and nothing
            // used for refresh and the scheduler-failure command.
            DisplayMarketingNoteCommand = new BaseCommand(this.DisplayMarketingNote);
            StartDownloadCommand = new BaseCommand(this.StartDownload);
            CancelDownloadCommand = new BaseCommand(this.CancelDownload);
            PauseDownloadCommand = new BaseCommand(this.PauseDownload);
            ResumeDownloadCommand = new BaseCommand(this.ResumeDownload);
            RefreshUpdateLicenseCommand = new BaseCommand(RefreshDownload);
            OpenDownloadFileCommand = new BaseCommand(this.OpenDownloadFile);
            OpenLicenseRequiredUrlInBrowserCommand = new BaseCommand(this.OpenLicenseRequiredUrlInBrowser);
            OpenReleaseNotesUrlInBrowserCommand = new BaseCommand(this.OpenReleaseNotesUrlInBrowser);
            FailedRefreshCommand = new BaseCommand(this.FailedRefreshDetails);
        }

        /// <summary>
        /// Method to Registers the swmdownload and https protocol
        /// </summary>
        private static void RegisterProtocols()
        {
            // Protocol registration runs once per view model, from the constructor.
            DownloadWrapper.RegisterProtocols();
        }

        /// <summary>
        /// Method to get product update view details
        /// </summary>
        /// <returns>returns product update view details</returns>
        private List<ProductUpdateViewDetails> GetProductUpdateViewDetails()
        {
            try
            {
                // A null result from the update manager is treated as "no products", which yields
                // an empty list.
                var productList = GetAllProductUpdates() ?? new List<Product>();
                // Flattens every feature of every available update of every product into one list,
                // duplicates included, so licensing is queried once for all rows.
                var featureList = productList.SelectMany(x => x.AvailableUpdates.SelectMany(y => y.FeatureNameVersions.Select(z => new Evvedor.Common.Dto.Services.DataContracts.Feature { Name = z.FeatureName, Version = z.FeatureVersion })));
                // Null means "no feature information": either no update lists any features, or the
                // license lookup failed. The licensing rule below treats these two cases
                // differently.
                var featureInfoList = featureList.Any() ? GetFeatureResposneList(featureList) : null;
                var lstProductUpdateViewDetails = new List<ProductUpdateViewDetails>();
                foreach (var productUpdate in productList)
                {
                   
                    // Updates are sorted newest first by VersionCompare, so element 0 is the
                    // newest version and the rest become the older-version rows.
                    var sortedUpdatesList = productUpdate.AvailableUpdates.OrderByDescending(u=>u.UpdateVersion, new Comparer.VersionCompare()).ToList();
                    // A product with no updates still gets a row, with null version, URL and
                    // dates, so it stays visible in the list.
                    if (!sortedUpdatesList.Any())
                    {
                        lstProductUpdateViewDetails.Add(
                        new ProductUpdateViewDetails()
                        {
                            ProductName = productUpdate.BaseProductName,
                            ProductDisplayName = productUpdate.BaseProductDisplayName,
                            ProductVersion = null,
                            PackageCdnUrl = null,
                            ReleaseNoteUrl = null,
                            MarketingUrl = null,
                            IsLicenseRequired = false,
                            ReleaseDate = null,
                            DownloadStatus = DownloadStatus.Pending,
                            DownloadUrlExpiryDateTime = 0,
                            DownloadFileSize = null,
                            DownloadLocation = DownloadFolderName,
                            IsProductEOL = productUpdate.IsProductEOL,
                            PreviousAvailableVersionsForDownload = new ObservableCollection<ProductUpdateViewDetails>(),
                        });
                    }
                    else
                    {
                        // Never null here, because the list was just checked to be non-empty.
                        var newerVersionOfUpdate = sortedUpdatesList.FirstOrDefault();
                        if (newerVersionOfUpdate != null)
                        {
                            // Logic to evaluate whether the product is licensed or not.
                            newerVersionOfUpdate.IsLicenseRequired = newerVersionOfUpdate.FeatureNameVersions.Any() ? (!(featureInfoList == null) ? newerVersionOfUpdate.FeatureNameVersions.Any(x => featureInfoList.Any(y => y.FeatureName.Equals(x.FeatureName) && y.FeatureVersion.Equals(x.FeatureVersion) && y.Status.Equals("Unlicensed"))) : true) : false;
                            // Each older version becomes a child row, using the same licensing
                            // rule and the same installed and end-of-life flags taken from its own
                            // update.
                            var previousAvailableUpdates = sortedUpdatesList.Skip(1).ToList();
                            var previousAvailableversionsforDownload = previousAvailableUpdates.Any() ? previousAvailableUpdates.Select(update =>
                            new ProductUpdateViewDetails()
                            {
                                ProductName = productUpdate.BaseProductName,
                                ProductDisplayName = productUpdate.BaseProductDisplayName,
                                ProductVersion = update.UpdateVersion,
                                PackageCdnUrl = update.DownloadUrl,
                                ReleaseNoteUrl = update.ReleaseNoteUrl,
                                MarketingUrl = UpdateMarketingNoteUrl(update.MarketingUrl),
                                IsLicenseRequired = update.FeatureNameVersions.Any() ? (!(featureInfoList == null) ? update.FeatureNameVersions.Any(x => featureInfoList.Any(y => y.FeatureName.Equals(x.FeatureName) && y.FeatureVersion.Equals(x.FeatureVersion) && y.Status.Equals("Unlicensed"))) : true) : false,
                                ReleaseDate = UiHelper.FormatActionDate(update.PublishDate.ToString(CultureInfo.InvariantCulture), true),
                                DownloadStatus = DownloadStatus.Pending,
                                DownloadUrlExpiryDateTime = update.ExpirationTime,
                                DownloadFileSize = DownloadHelper.ToFileSizeFormat(update.DownloadSize),
                                DownloadLocation = DownloadFolderName,
                                IsProductEOL = update.IsProductEOL,
                                IsProductInstalled = update.IsProductInstalled,
                                IsInstalledProdDiscontinue = update.IsProductEOL && update.IsProductInstalled,
                                FeatureNameVersions = new ObservableCollection<FeatureNameVersion>(update.FeatureNameVersions),
                            }).ToList() : new List<ProductUpdateViewDetails>();

                            // Parent row. IsProductUpToDate is true only when there are no older
                            // versions. InstalledProductVersion and InstalledProductReleaseOn come
                            // from the first older version flagged as installed, or from the
                            // newest version when no older exists. When older versions exist but
                            // none is installed, they become null. IsInstalledProdDiscontinue is
                            // true if any older version is end-of-life.
                            lstProductUpdateViewDetails.Add(
                            new ProductUpdateViewDetails()
                            {
                                ProductName = productUpdate.BaseProductName,
                                ProductDisplayName = productUpdate.BaseProductDisplayName,
                                ProductVersion = newerVersionOfUpdate.UpdateVersion,
                                PackageCdnUrl = newerVersionOfUpdate.DownloadUrl,
                                ReleaseNoteUrl = newerVersionOfUpdate.ReleaseNoteUrl,
                                MarketingUrl = UpdateMarketingNoteUrl(newerVersionOfUpdate.MarketingUrl),
                                IsLicenseRequired = newerVersionOfUpdate.IsLicenseRequired,
                                ReleaseDate = UiHelper.FormatActionDate(newerVersionOfUpdate.PublishDate.ToString(CultureInfo.InvariantCulture), true),
                                DownloadStatus = DownloadStatus.Pending,
                                DownloadUrlExpiryDateTime = newerVersionOfUpdate.ExpirationTime,
                                DownloadFileSize = DownloadHelper.ToFileSizeFormat(newerVersionOfUpdate.DownloadSize),
                                DownloadLocation = DownloadFolderName,
                                IsProductUpToDate = previousAvailableversionsforDownload.Count > 0 ? false : true,
                                IsProductEOL = newerVersionOfUpdate.IsProductEOL,
                                IsInstalledProdDiscontinue = previousAvailableversionsforDownload.AsEnumerable().Count() > 0 ? previousAvailableversionsforDownload.AsEnumerable().Where(x => x.IsProductEOL).Count() > 0 ? true : false : false,
                                InstalledProductVersion = previousAvailableversionsforDownload.AsEnumerable().Count() > 0 ? previousAvailableversionsforDownload.AsEnumerable().Where(x => x.IsProductInstalled).FirstOrDefault()?.ProductVersion.ToString() : newerVersionOfUpdate.UpdateVersion,
                                InstalledProductReleaseOn = previousAvailableversionsforDownload.AsEnumerable().Count() > 0 ? previousAvailableversionsforDownload.AsEnumerable().Where(x => x.IsProductInstalled).FirstOrDefault()?.ReleaseDate.ToString() : UiHelper.FormatActionDate(newerVersionOfUpdate.PublishDate.ToString(CultureInfo.InvariantCulture), true),
                                PreviousAvailableVersionsForDownload = new ObservableCollection<ProductUpdateViewDetails>(previousAvailableversionsforDownload),
                                FeatureNameVersions = new ObservableCollection<FeatureNameVersion>(newerVersionOfUpdate.FeatureNameVersions),
                            });
                        }
                    }
                }

                // Removes the installed older version from each child list so it is not offered
                // for download. When none is installed, FirstOrDefault gives null and Remove
                // changes nothing. IsProductUpToDate was computed before this removal, so a
                // product whose only older version is the installed one keeps false with an empty
                // child list.
                foreach (var lstItems in lstProductUpdateViewDetails)
                {
                    lstItems.PreviousAvailableVersionsForDownload.Remove(lstItems.PreviousAvailableVersionsForDownload.Where(r => r.IsProductInstalled).FirstOrDefault());
                }

                // The cache is updated only on success, so LatestSMProductUpdateViewDetails sees
                // the rows just built.
                latestProductUpdateViewDetails = lstProductUpdateViewDetails;
                return lstProductUpdateViewDetails;
            }
            catch (Exception)
            {
                // Any failure, including a failure while building a row, yields an empty list and
                // leaves the cache unchanged.
                return new List<ProductUpdateViewDetails>();
            }
        }

        /// <summary>
        /// Feature name and version details
        /// </summary>
        /// <param name="featureList">feature lists</param>
        /// <returns>returns the feature information list</returns>
        private List<FeatureInfo> GetFeatureResposneList(IEnumerable<Evvedor.Common.Dto.Services.DataContracts.Feature> featureList)
        {
            // Returns null when the feature list is empty or the license call fails; failures are
            // logged without a dialog.
            LicensingManager objLicenseManager = new LicensingManager();
            List<FeatureInfo> featureResponseList = null;
            try
            {
                if (featureList.Any())
                {
                    // One request covers all features; the result is materialized so later Any
                    // calls do not re-run the query.
                    featureResponseList = objLicenseManager.GetFeatureInfo(new GetFeatureInfoRequest() { Features = featureList }).ToList();
                }

                return featureResponseList;
            }
            catch (ApiException ex)
            {
                // An ApiException is logged by its error code; any other exception is logged by
                // its message. Both paths return the still-null list.
                var message = UserNotification.GetNotification(ex.ErrorCode.ToString(), false);
                LogWriter.Error("UI.ViewModel.UpdateInventoryViewModel.GetFeatureResposneList", message);
                return featureResponseList;
            }
            catch (Exception e)
            {
                var message = UserNotification.GetNotification(e.Message, false);
                LogWriter.Error("UI.ViewModel.UpdateInventoryViewModel.GetFeatureResposneList", message);
                return featureResponseList;
            }
        }

        /// <summary>
        /// Swaps a language segment in the marketing URL for the current UI culture. The URL is
        /// split on dots, and the segment just before the first segment containing "htm" is
        /// replaced if it parses as a culture name. For example, the parts notes, en-US, html
        /// become notes, de-DE, html for a German UI. Any other shape returns the URL unchanged.
        /// </summary>
        private string UpdateMarketingNoteUrl(string marketingNoteUrl)
        {
            if (string.IsNullOrEmpty(marketingNoteUrl))
            {
                // Null or empty URLs are returned unchanged, and GetHTMLContent later records
                // these rows as failed loads.
                return marketingNoteUrl;
            }

            var urlList = marketingNoteUrl.Split('.').ToList();
            // Matches the first dot-separated segment containing "htm", which also covers "html".
            var htmlTextIndex = urlList.FindIndex(a => a.Contains("htm") || a.Contains("html"));
            // An index of -1 means there is no html segment, and 0 means nothing comes before it;
            // both keep the URL as it is.
            if (htmlTextIndex < 1 || urlList.Count < htmlTextIndex)
            {
                return marketingNoteUrl;
            }

            // The segment must be accepted by the CultureInfo constructor; for example, a plain
            // file-name segment such as "notes" fails and the URL is returned unchanged.
            if (!ValidateLanguageCode(urlList[htmlTextIndex - 1]))
            {
                return marketingNoteUrl;
            }

            // The culture's Name, such as "fr-FR", replaces the segment before the parts are
            // joined back with dots.
            urlList[htmlTextIndex - 1] = UserProfile.CurrentUserCulture.Name;
            marketingNoteUrl = string.Join(".", urlList.ToArray());
            return marketingNoteUrl;
        }

        private bool ValidateLanguageCode(string langCode)
        {
            try
            {
                // Used only as a check: the constructor throws for names it does not accept, and
                // the catch turns that into false.
                var cultureInfo = new CultureInfo(langCode);
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Method to get all product updates
        /// </summary>
        /// <returns>returns list of product updates</returns>
        private List<Product> GetAllProductUpdates()
        {
            ProductUpdateManager objUpdateManager = new ProductUpdateManager();
            // A new manager is created per call; any exception it throws is caught in
            // GetProductUpdateViewDetails.
            return objUpdateManager.GetAllProductUpdates();
        }

        /// <summary>
        /// Method to manage the product updates
        /// </summary>
        private void CheckProductUpdates()
        {
            // Does nothing when there are no rows. This runs every 50 ms from the polling loop, on
            // a background thread.
            if (ProductUpdates != null && ProductUpdates.Any())
            {
                // Only the first parent row in Running state supplies the expiry, and child rows
                // are not searched. With no running row it stays 0, and CheckDownloads then uses
                // each row's own stored expiry.
                double downloadURLExpiry = 0;
                var downloadingProduct = ProductUpdates.Where(prod => prod.DownloadStatus == DownloadStatus.Running).ToList();
                if (downloadingProduct.Count > 0)
                {
                    downloadURLExpiry = downloadingProduct[0].DownloadUrlExpiryDateTime;
                }

                // Expiry and retry count are passed by reference, so the download manager call can
                // update both. The updated expiry is then stamped onto matched rows.
                var lstDownloadWrapper = DownloadWrapper.GetDownloadManagerList(ref downloadURLExpiry, ref downloadRetryAttempt, IsDownloadRunning, isRefreshRunning, SamConstants.LicensingPortalAddress);
                if ((int)lstDownloadWrapper.StatusCode == (int)ApiErrorCode.DownloadSuccess && lstDownloadWrapper.ResponseContent != null)
                {
                    // On success, the queue state is copied onto the rows, and then the running
                    // entries are checked against the list.
                    this.UpdateProductUpdates(lstDownloadWrapper.ResponseContent, downloadURLExpiry);
                    this.CheckRunningDownloads(lstDownloadWrapper);
                }
                else
                {
                    // On failure or an empty response, every parent and child row is reset to
                    // Pending at the default folder, and polling is stopped through
                    // IsDownloadRunning.
                    foreach (var item in ProductUpdates)
                    {
                        item.DownloadLocation = DownloadFolderName;
                        item.DownloadStatus = DownloadStatus.Pending;
                        foreach (var items in item.PreviousAvailableVersionsForDownload)
                        {
                            items.DownloadLocation = DownloadFolderName;
                            items.DownloadStatus = DownloadStatus.Pending;
                        }
                    }

                    this.CheckRunningDownloads(lstDownloadWrapper);
                    IsDownloadRunning = false;
                }
            }
        }

        /// <summary>
        /// Method to check the running downloads
        /// </summary>
        /// <param name="lstDownloadWrapper">download wrapper as parameter</param>
        private void CheckRunningDownloads(DownloadResponse<List<DownloadWrapper>> lstDownloadWrapper)
        {
            // A missing response means nothing is queued.
            if (lstDownloadWrapper.ResponseContent == null)
            {
                this.IsDownloadManagerQueueEmpty = true;
            }
            else
            {
                // Running means any entry not "Ended" and not a "Prepared" entry whose transferred
                // amount equals its file size. For example, a Prepared entry with 10 of 10 MB
                // transferred counts as done, while one with 4 of 10 MB counts as running.
                List<DownloadWrapper> lstRunningDownloads = lstDownloadWrapper.ResponseContent.Where(elog => elog.State != "Ended" && !(elog.State == "Prepared" && elog.FileSize == elog.Transferred)).ToList<DownloadWrapper>();
                if (lstRunningDownloads.Count == 0)
                {
                    this.IsDownloadManagerQueueEmpty = true;
                }
                else
                {
                    // Only the first running entry is examined by CheckActiveProducts.
                    this.CheckActiveProducts(lstRunningDownloads);
                }
            }
        }

        /// <summary>
        /// Method to check the active products
        /// </summary>
        /// <param name="lstRunningDownloads">to hold running download list</param>
        private void CheckActiveProducts(List<DownloadWrapper> lstRunningDownloads)
        {
            // The first running download is matched against parent and child rows by product name
            // and version.
            var IsActiveProduct = ProductUpdates.Any(p =>
            (p.ProductName == lstRunningDownloads[0].BaseProductName && p.ProductVersion == lstRunningDownloads[0].BaseProductVersion) ||
            p.PreviousAvailableVersionsForDownload.Any(pa => pa.ProductName == lstRunningDownloads[0].BaseProductName && pa.ProductVersion == lstRunningDownloads[0].BaseProductVersion));

            // The flag is true when the running download belongs to no row; in that case the
            // download is also cancelled in the download manager.
            this.IsDownloadManagerQueueEmpty = !IsActiveProduct;
            if (!IsActiveProduct)
            {
                DownloadWrapper.CancelDownload(new DownloadEventArgs()
                {
                    PackageCdnUrl = lstRunningDownloads[0].ResourceFileUrl,
                    BaseProductName = lstRunningDownloads[0].BaseProductName,
                    BaseProductVersion = lstRunningDownloads[0].BaseProductVersion
                });
            }
        }

        /// <summary>
        /// Method to update the product updates
        /// </summary>
        /// <param name="lstDownloadWrapper">to hold list of downloads</param>
        /// <param name="downloadURLExpiry">to hold expired list of downloads</param>
        private void UpdateProductUpdates(List<DownloadWrapper> lstDownloadWrapper, double downloadURLExpiry)
        {
            // Every parent row and every child row is matched against the queue individually.
            foreach (var item in ProductUpdates)
            {
                this.CheckDownloads(item, lstDownloadWrapper, downloadURLExpiry);
                foreach (var items in item.PreviousAvailableVersionsForDownload)
                {
                    this.CheckDownloads(items, lstDownloadWrapper, downloadURLExpiry);
                }
            }

            // Polling stops once no queue entry maps to Running. Paused, Successful and Failed
            // entries do not keep the loop alive.
            if (lstDownloadWrapper.Where(r => GetCurrentDownloadingStatus(r.State) == DownloadStatus.Running).ToList().Count == 0)
            {
                IsDownloadRunning = false;
            }
        }

        /// <summary>
        /// Method to Modify the state of update item according to updated download item state.
        /// </summary>
        /// <param name="item">to hold the product item</param>
        /// <param name="lstDownloadWrapper">to hold download wrapper list</param>
        /// <param name="downloadURLExpiry">to hold download url expiry</param>
        public void CheckDownloads(ProductUpdateViewDetails item, List<DownloadWrapper> lstDownloadWrapper, double downloadURLExpiry)
        {
            // Matching uses these two keys in each queue entry's extended properties, so a row
            // matches only the entry for its own name and version.
            var extendedProperties = new Dictionary<string, object>();
            extendedProperties["ProductName"] = item.ProductName;
            extendedProperties["ProductVersion"] = item.ProductVersion;

            // An expiry of 0 means no running row supplied one, so the row keeps its own stored
            // expiry.
            if (downloadURLExpiry == 0)
            {
                downloadURLExpiry = item.DownloadUrlExpiryDateTime;
            }

            //// To find the match item from the downloaded list compared with available list
            int currentIndex = lstDownloadWrapper.FindIndex(a => DownloadHelper.IsParameterEquals(a.ExtendedProperties, extendedProperties));
            // A row with a queue entry takes its progress, status and file location; a row without
            // one is reset to Pending at the default folder.
            if (currentIndex > -1)
            {
                this.UpdateProductitem(item, lstDownloadWrapper, downloadURLExpiry, currentIndex);
            }
            else
            {
                item.DownloadLocation = DownloadFolderName;
                item.DownloadStatus = DownloadStatus.Pending;
            }

            //// SetDownloadStatusToolTipMessage(), call this method to modify download, refresh, resume button status toolTip
            if (item.DownloadStatus == DownloadStatus.Paused)
            {
                this.SetDownloadStatusToolTipMessage(item.ProductName, item.ProductVersion, item.DownloadStatus);
            }
        }

        /// <summary>
        /// Method to update the product item
        /// </summary>
        /// <param name="item">to hold selected product update view detail item</param>
        /// <param name="lstDownloadWrapper">to hold list of download wrapper</param>
        /// <param name="downloadURLExpiry">to hold downloadurl expired link</param>
        /// <param name="index">to hold selected product index</param>
        public void UpdateProductitem(ProductUpdateViewDetails item, List<DownloadWrapper> lstDownloadWrapper, double downloadURLExpiry, int index)
        {
            // TimeSpanFormatter shows only the largest unit left, such as "3m".
            item.DownloadTimeLeft = TimeSpanFormatter(lstDownloadWrapper[index].TimeLeft);
            // While the entry is still preparing, a "retrieving" text replaces the transferred
            // size.
            if (lstDownloadWrapper[index].State == "NeedToPrepare" || lstDownloadWrapper[index].State == "Preparing")
            {
                item.DownloadedFileSize = Resource.SAM_DOWNLOAD_RETRIEVING;
            }
            else
            {
                item.DownloadedFileSize =lstDownloadWrapper[index].Transferred;
            }

            item.DownloadUrlExpiryDateTime = downloadURLExpiry;
            item.DownloadProgress = lstDownloadWrapper[index].Progress;
            // ForceFailed is set to true when an entry has failed with its forced-fail flag set.
            // Otherwise it keeps its previous value, so it stays true across polls until
            // StartDownload, CancelDownload or ResumeInstance clears it. ForcedDownloadFail.Value
            // is read only after the failed-state test has passed.
            this.ForceFailed = DownloadStatus.Failed == GetCurrentDownloadingStatus(lstDownloadWrapper[index].State) && lstDownloadWrapper[index].ForcedDownloadFail.Value ?
                lstDownloadWrapper[index].ForcedDownloadFail.Value : this.ForceFailed;

            // While ForceFailed is true, entries whose state string equals the Paused or Failed
            // enum names are shown as Failed; all other states map through
            // GetCurrentDownloadingStatus.
            item.DownloadStatus = ((lstDownloadWrapper[index].State == DownloadStatus.Paused.ToString() || lstDownloadWrapper[index].State == DownloadStatus.Failed.ToString()) && ForceFailed) ?
                DownloadStatus.Failed : GetCurrentDownloadingStatus(lstDownloadWrapper[index].State);
            item.DownloadLocation = lstDownloadWrapper[index].LocalFile;
            // A paused entry whose downloaded size equals the expected size counts as finished.
            // For example, both values reading "120 MB" turn Paused into Successful.
            if (item.DownloadFileSize == item.DownloadedFileSize && item.DownloadStatus == DownloadStatus.Paused)
            {
                item.DownloadStatus = DownloadStatus.Successful;
            }

            //// Removes download and refresh failed product update
            if (!File.Exists(item.DownloadLocation) && item.DownloadStatus.Equals(DownloadStatus.Successful))
            {
                item.DownloadLocation = DownloadFolderName;
                item.DownloadStatus = DownloadStatus.Pending;
                DownloadWrapper.CancelDownload(new DownloadEventArgs()
                {
                    BaseProductName = item.ProductName,
                    BaseProductVersion = item.ProductVersion,
                    BaseProductDisplayName = item.ProductDisplayName,
                    PackageCdnUrl = item.PackageCdnUrl
                });
            }

            // A failure reported after polling has stopped sets a generic failure message for the
            // view and logs the entry's last error.
            if (item.DownloadStatus == DownloadStatus.Failed && !IsDownloadRunning)
            {
                DownloadFailedReason = UserNotification.GetNotification(((int)ApiErrorCode.NoDownloadFound).ToString(), false);
                var elog = lstDownloadWrapper[index];
                // When the entry has no LastError, the logged fallback text depends on whether the
                // machine is online at this moment.
                if (AppHelper.IsInternetConnected())
                {
                    LogWriter.Error("ViewModel.UpdateInventoryViewModel.CheckDownloads", "Download {0} for {1} {2} on {3}. {4}", elog.State, item.ProductDisplayName, item.ProductVersion, DateTime.Now, elog.LastError == null ? "An unknown error occured." : elog.LastError.Message);
                }
                else
                {
                    LogWriter.Error("ViewModel.UpdateInventoryViewModel.CheckDownloads", "Download {0} for {1} {2} on {3}. {4}", elog.State, item.ProductDisplayName, item.ProductVersion, DateTime.Now, elog.LastError == null ? "No Internet Connectivity found on User Machine." : elog.LastError.Message);
                }
            }
        }

        /// <summary>
        /// Method to get the current state
        /// </summary>
        /// <param name="state">to get currently downloaded products </param>
        /// <returns>returns Download Status</returns>
        private static DownloadStatus GetCurrentDownloadingStatus(string state)
        {
            // Translates download-manager state strings into row statuses. Any state not listed,
            // including null, becomes Pending.
            switch (state)
            {
                case "Working":
                case "WaitingForReconnect":
                case "NeedToPrepare":
                case "Preparing":
                    return DownloadStatus.Running;
                // Prepared counts as Paused, which is why CheckRunningDownloads separately treats
                // a fully transferred Prepared entry as done.
                case "Prepared":
                case "Pausing":
                case "Paused":
                    return DownloadStatus.Paused;
                case "Ended":
                    return DownloadStatus.Successful;
                case "EndedWithError":
                    return DownloadStatus.Failed;
                default:
                    return DownloadStatus.Pending;
            }
        }

        /// <summary>
        /// Method to get product updates
        /// </summary>
        /// <returns>returns product update details</returns>
        private ObservableCollection<ProductUpdateViewDetails> GetProductUpdates()
        {
            return new ObservableCollection<ProductUpdateViewDetails>(this.GetProductUpdateViewDetails());
        }

        /// <summary>
        /// Method to display marketing note
        /// </summary>
        /// <param name="product">to hold product</param>
        private void DisplayMarketingNote(object product)
        {
            // Does nothing without a row; otherwise the window is greyed and the marketing note
            // dialog opens modally.
            if (product == null)
            {
                return;
            }

            AdornSetter.ApplyDisabledLook();
            var detailsView = new MarketingNoteDialog((ProductUpdateViewDetails)product);
            detailsView.ShowDialog();
        }

        /// <summary>
        /// Method to Start download
        /// </summary>
        /// <param name="product">to hold product</param>
        private void StartDownload(object product)
        {

            // A second start is ignored while a start, pause, resume or cancel is in progress, and
            // the update service must answer before anything else happens.
            if (product == null || isdownloadOperationRunning == true ||!CheckUpdateServiceRunning())
            {
                return;
            }

            // Each early return below clears this flag; on the download path StartDownloadProcess
            // clears it when it finishes on its background task.
            isdownloadOperationRunning = true;
            var productUpdateViewDetails = (ProductUpdateViewDetails)product;
            // Rows that need a license ask for confirmation first, and answering No abandons the
            // start.
            if (productUpdateViewDetails.IsLicenseRequired)
            {
                AdornSetter.ApplyDisabledLook();
                LicenseRequiredDialog dialog = new LicenseRequiredDialog();
                dialog.ShowDialog();
                if (dialog.DialogResult == LicenseRequiredDialogResult.No)
                {
                    this.isdownloadOperationRunning = false;
                    return;
                }
            }

            // The marketing URL is the target of the proxy check, and a blank URL skips the check
            // entirely.
            this.CheckProxyAuthentication(productUpdateViewDetails.MarketingUrl);
            // With a proxy required and no credential supplied in the dialog, the download cannot
            // go ahead.
            if (UserProfile.ProxySettings.IsProxyRequired && UserProfile.ProxyCredential == null)
            {
                this.isdownloadOperationRunning = false;
                return;
            }

            // Passing false pushes the current proxy host, port and credentials into the
            // downloader before the download is queued.
            UpdateDownloaderProxy(false);
            if (IsInternetConnected())
            {
                // The in-progress tooltip is set before the folder picker opens, so it stays set
                // even if the user cancels the picker.
                this.SetDownloadStatusToolTipMessage(productUpdateViewDetails.ProductDisplayName, productUpdateViewDetails.ProductVersion, Model.DownloadStatus.Running);
                var browseFolderDialog = new System.Windows.Forms.FolderBrowserDialog();
                if (browseFolderDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    this.isdownloadOperationRunning = false;
                    return;
                }

                // Target file is the chosen folder, plus AppHelper.FormatFileName of the name and
                // version joined by a space, plus ".zip". For example, folder D:\Pkgs with "Tool"
                // and "3.1" gives D:\Pkgs\<formatted name>.zip.
                productUpdateViewDetails.DownloadLocation = browseFolderDialog.SelectedPath + @"\" + AppHelper.FormatFileName(productUpdateViewDetails.ProductName + " " + productUpdateViewDetails.ProductVersion) + ".zip";
                // Clears the sticky forced-failure state before the new download starts, so
                // earlier failures do not mark it Failed.
                this.ForceFailed = false;
                Task.Factory.StartNew(() => this.StartDownloadProcess(productUpdateViewDetails));
            }
            else
            {
                LogWriter.Info("UpdateInventoryViewModel.StartDownload", "No Internet Connectivity found on User Machine.");
                this.isdownloadOperationRunning = false;
            }
            // Runs after both the online and the offline branch, but not after the earlier
            // returns.
            productUpdateViewDetails.IsEventHandlerAttached = true;
        }

        /// <summary>
        /// Method to close download
        /// </summary>
        /// <param name="product">to hold product</param>
        private void CancelDownload(object product)
        {
            // A null parameter casts to null, and the check below returns before anything uses it.
            var productUpdateDetails = (ProductUpdateViewDetails)product;
            if (productUpdateDetails == null || isdownloadOperationRunning == true)
            {
                return;
            }

            isdownloadOperationRunning = true;
            // Busy state and the disabled look are applied before the confirmation dialog, and the
            // flag is cleared if the user declines.
            UiHelper.SetBusyState();
            AdornSetter.ApplyDisabledLook();
            DownloadCancelDialog dialog = new DownloadCancelDialog(productUpdateDetails.ProductDisplayName);
            dialog.ShowDialog();
            if (dialog.DialogResult == DownloadCancelDialogResult.No)
            {
                this.isdownloadOperationRunning = false;
                return;
            }
            this.ForceFailed = false;
            // Turning this off ends any active polling loop before the cancel call.
            IsDownloadRunning = false;
            var downloadResponse = DownloadWrapper.CancelDownload(new DownloadEventArgs()
            {
                BaseProductName = productUpdateDetails.ProductName,
                BaseProductVersion = productUpdateDetails.ProductVersion,
                BaseProductDisplayName = productUpdateDetails.ProductDisplayName,
                PackageCdnUrl = productUpdateDetails.PackageCdnUrl
            });

            // On success, rows are re-synced and the queue is marked empty; on failure, only this
            // row goes back to Pending.
            if ((int)downloadResponse.StatusCode == (int)ApiErrorCode.DownloadSuccess)
            {
                this.CheckProductUpdates();
                this.IsDownloadManagerQueueEmpty = true;
            }
            else
            {
                productUpdateDetails.DownloadStatus = Model.DownloadStatus.Pending;
            }

            // RefreshDownloadDetails starts a new loop only when none is marked initialized.
            this.RefreshDownloadDetails();
            productUpdateDetails.IsEventHandlerAttached = false;
            this.isdownloadOperationRunning = false;
        }

        /// <summary>
        /// Method to Pause download
        /// </summary>
        /// <param name="product">to hold product</param>
        private void PauseDownload(object product)
        {

            // The busy cursor is set before the guard, so ignored clicks also show it briefly.
            UiHelper.SetBusyState();
            if (product == null || isdownloadOperationRunning == true)
            {
                return;
            }

            isdownloadOperationRunning = true;
            var productUpdateDetails = (ProductUpdateViewDetails)product;
            // Setting this false first makes the running polling loop stop.
            this.IsDownloadRunning = false;
            var downloadResponse = DownloadWrapper.PauseDownload(new DownloadEventArgs()
            {
                PackageCdnUrl = productUpdateDetails.PackageCdnUrl,
                BaseProductName = productUpdateDetails.ProductName,
                BaseProductVersion = productUpdateDetails.ProductVersion,
                BaseProductDisplayName = productUpdateDetails.ProductDisplayName
            });

            if ((int)downloadResponse.StatusCode == (int)ApiErrorCode.DownloadSuccess)
            {
                // Clearing IsInitialized lets RefreshDownloadDetails below start a fresh loop,
                // which records the paused state on the rows.
                this.IsInitialized = false;
            }
            else
            {
                // A failed pause marks the row Failed, with a message looked up from the returned
                // status code.
                productUpdateDetails.DownloadStatus = Model.DownloadStatus.Failed;
                this.DownloadFailedReason = UserNotification.GetNotification(((int)downloadResponse.StatusCode).ToString(), false);
            }

            // The tooltip switches to the paused text whether or not the pause succeeded.
            this.SetDownloadStatusToolTipMessage(productUpdateDetails.ProductName, productUpdateDetails.ProductVersion, DownloadStatus.Paused);
            this.RefreshDownloadDetails();
            isdownloadOperationRunning = false;

        }

        /// <summary>
        /// Method to Resume download
        /// </summary>
        /// <param name="product">to hold product</param>
        private void ResumeDownload(object product)
        {

            // The cast comes before the null check; a null parameter casts to null and is stopped
            // by the guard.
            UiHelper.SetBusyState();
            ProductUpdateViewDetails objProduct = (ProductUpdateViewDetails)product;
            // A missing row, no internet, a command already in progress, or an unreachable update
            // service all end here with the same log line.
            if (product == null || !IsInternetConnected() || isdownloadOperationRunning == true || !CheckUpdateServiceRunning())
            {
                LogWriter.Info("UpdateInventoryViewModel.ResumeDownload", "No Internet Connectivity found on User Machine.");
                return;
            }

            isdownloadOperationRunning = true;
            // Same proxy gate as StartDownload: the marketing URL is the check target, and a
            // required but missing credential abandons the resume.
            this.CheckProxyAuthentication(objProduct.MarketingUrl);
            if (UserProfile.ProxySettings.IsProxyRequired && UserProfile.ProxyCredential == null)
            {
                this.isdownloadOperationRunning = false;
                return;
            }

            UpdateDownloaderProxy(false);
            // The queue is read again so the resume can tell whether the download manager still
            // knows this product version.
            List<DownloadWrapper> lstDownloadinProgress = DownloadWrapper.GetDownloadManagerQueue(SamConstants.LicensingPortalAddress);
            // When the product is no longer queued, resume behaves like a fresh start with a
            // folder prompt. Otherwise the existing entry is resumed on a background task.
            if ((lstDownloadinProgress.Count == 0) || !lstDownloadinProgress.Any(objDownloaad => objDownloaad.BaseProductName == objProduct.ProductName && objDownloaad.BaseProductVersion == objProduct.ProductVersion))
            {
                var browseFolderDialog = new System.Windows.Forms.FolderBrowserDialog();
                if (browseFolderDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    this.isdownloadOperationRunning = false;
                    return;
                }

                objProduct.DownloadLocation = browseFolderDialog.SelectedPath + @"\" + AppHelper.FormatFileName(objProduct.ProductName + " " + objProduct.ProductVersion) + ".zip";
                // This path does not reset ForceFailed, unlike StartDownload.
                Task.Factory.StartNew(() => StartDownloadProcess(objProduct));
            }
            else
            {
                // The in-progress tooltip is set before the resume task is started.
                SetDownloadStatusToolTipMessage(objProduct.ProductName, objProduct.ProductVersion, DownloadStatus.Running);
                Task.Factory.StartNew(() => ResumeInstance(objProduct));
            }
        }

        /// <summary>
        /// Method to Resume download instance
        /// </summary>
        /// <param name="productUpdateDetails">to hold product</param>
        private void ResumeInstance(ProductUpdateViewDetails productUpdateDetails)
        {
            // Clears the sticky forced-failure state so the resumed entry is not shown as Failed
            // immediately.
            this.ForceFailed = false;
            LogWriter.Info("ViewModel.UpdateInventoryViewModel.ResumeInstance", "Download {0} for {1}  {2} on {3}", "resumed", productUpdateDetails.ProductDisplayName, productUpdateDetails.ProductVersion, DateTime.Now);
            string oldUrl = productUpdateDetails.PackageCdnUrl;
            // UrlExists receives a copy of the stored URL by reference. A false result restarts
            // the queued entry with StartDownload; a true result goes through
            // Downloader.Utility.UpdateNewUrl instead.
            if (!Downloader.Utility.UrlExists(ref oldUrl, productUpdateDetails.ProductName, productUpdateDetails.ProductVersion, UserProfile.ProxyCredential))
            {
                var downloadResponse = downloadWrapper.StartDownload(new DownloadEventArgs()
                {
                    BaseProductName = productUpdateDetails.ProductName,
                    BaseProductDisplayName = productUpdateDetails.ProductDisplayName,
                    BaseProductVersion = productUpdateDetails.ProductVersion,
                    PackageCdnUrl = productUpdateDetails.PackageCdnUrl,
                    IsEventHandlerAttached = productUpdateDetails.IsEventHandlerAttached
                });

                // Success starts polling; failure marks the row Failed with a message for the
                // returned status code.
                if ((int)downloadResponse.StatusCode == (int)ApiErrorCode.DownloadSuccess)
                {
                    this.RefreshDownloadDetails();
                }
                else
                {
                    productUpdateDetails.DownloadStatus = Model.DownloadStatus.Failed;
                    this.DownloadFailedReason = UserNotification.GetNotification(((int)downloadResponse.StatusCode).ToString(), false);
                }
            }
            else
            {
                var apiResponse = Downloader.Utility.UpdateNewUrl(productUpdateDetails.ProductName, productUpdateDetails.ProductVersion, UserProfile.ProxyCredential, productUpdateDetails.IsEventHandlerAttached);
                // Any status other than success marks the row Failed with the generic no-download
                // message.
                if ((int)apiResponse == (int)ApiErrorCode.DownloadSuccess)
                {
                    this.RefreshDownloadDetails();
                }
                else
                {
                    productUpdateDetails.DownloadStatus = Model.DownloadStatus.Failed;
                    this.DownloadFailedReason = UserNotification.GetNotification(((int)ApiErrorCode.NoDownloadFound).ToString(), false);
                }
            }

            // Releases the command lock for the next start, pause, resume or cancel.
            productUpdateDetails.IsEventHandlerAttached = true;
            this.isdownloadOperationRunning = false;
        }

        /// <summary>
        /// Method to refresh the downloads
        /// </summary>
        /// <param name="product">to hold product</param>
        private void RefreshDownload(object product)
        {
            // Nothing happens unless both services answer; each failing probe shows its own
            // dialog.
            UiHelper.SetBusyState();
            if (CheckLicenseServiceRunning() && CheckUpdateServiceRunning())
            {
                try
                {
                    Evvedor.Common.Dto.Services.DataContracts.ProxyCredentials userproxy = new ProxyCredentials();
                    // Full online refresh runs only when online licensing is on, the internet
                    // check passes and the licensing-portal probe succeeds. Each failing check
                    // shows a dialog.
                    if (UserProfile.IsOnlineLicensingEnabled && this.IsInternetConnected() && this.IsPingStatusOk())
                    {

                        this.CheckProxyAuthentication(SamConstants.LicensingPortalAddress);
                        if (UserProfile.ProxySettings.IsProxyRequired && UserProfile.ProxyCredential == null)
                        {
                            return;
                        }

                        if (UserProfile.ProxySettings.IsProxyRequired)
                        {
                            userproxy = UserProfile.ProxyCredential;
                        }

                        // Set through the property so UserProfile sees the refresh;
                        // FetchProductUpdatesOnline clears it when it finishes.
                        IsRefreshRunning = true;
                        // The online fetch runs on a background task, followed by a reload of the
                        // list.
                        Task.Factory.StartNew(() => FetchProductUpdatesOnline(userproxy));
                    }
                    else if (UserProfile.IsOnlineLicensingEnabled)
                    {
                        if (AppHelper.IsInternetConnected())
                        {
                            this.CheckProxyAuthentication(SamConstants.LicensingPortalAddress);
                            if (UserProfile.ProxySettings.IsProxyRequired && UserProfile.ProxyCredential == null)
                            {
                                return;
                            }

                            if (UserProfile.ProxySettings.IsProxyRequired)
                            {
                                userproxy = UserProfile.ProxyCredential;
                            }
                        }

                        // The field is set directly, so UserProfile and the view are not told.
                        // CheckProductUpdates still passes the field to the download manager
                        // during this reload.
                        isRefreshRunning = true;
                        LoadUpdateData();
                        IsRefreshRunning = false;
                    }
                    else
                    {
                        // Online licensing is off, so the list is cleared and the view switches to
                        // its no-online-setting state.
                        ProductUpdates = null;
                        this.IsOnlineSettingNone = true;
                    }
                }
                catch (ApiException ex)
                {
                    HandleApiException(ex);
                }
            }
        }

        /// <summary>
        /// Fetches product update online and displays them.
        /// </summary>
        /// <param name="userproxy">Proxy user credentials in case of proxy server.</param>
        private void FetchProductUpdatesOnline(Evvedor.Common.Dto.Services.DataContracts.ProxyCredentials userproxy)
        {
            try
            {
                ProductUpdateManager objUpdateManager = new ProductUpdateManager();
                // An empty ProxyCredentials is passed when no proxy is required.
                objUpdateManager.GetProductUpdatesOnline(userproxy);
            }
            catch (Exception)
            {
                // The list is reloaded and the refresh flag cleared whether or not the online
                // fetch succeeds; the exception is discarded.
                this.LoadUpdateData();
                this.IsRefreshRunning = false;
                return; // Exception suppressed
            }

            this.LoadUpdateData();
            this.IsRefreshRunning = false;
        }

        /// <summary>
        /// Fetches product notnification.
        /// </summary>
        /// <param name="systemId">the system id</param>
        /// <param name="lstProduct">the products received</param>
        public void FetchProductNotificationOnline(string systemId, out List<Product> lstProduct)
        {
            // The out list starts empty, so every early return and every failure hands back an
            // empty list rather than null.
            lstProduct = new List<Product>();
            try
            {
                Evvedor.Common.Dto.Services.DataContracts.ProxyCredentials userproxy = new ProxyCredentials();
                // Same gate as the online refresh: licensing on, internet available and portal
                // probe successful. Otherwise the empty list is returned.
                if (UserProfile.IsOnlineLicensingEnabled && this.IsInternetConnected() && this.IsPingStatusOk())
                {

                    this.CheckProxyAuthentication(SamConstants.LicensingPortalAddress);
                    if (UserProfile.ProxySettings.IsProxyRequired && UserProfile.ProxyCredential == null)
                    {
                        return;
                    }

                    if (UserProfile.ProxySettings.IsProxyRequired)
                    {
                        userproxy = UserProfile.ProxyCredential;
                    }

                    ProductUpdateManager objUpdateManager = new ProductUpdateManager();
                    // Notifications are requested for the given system ID through the proxy
                    // credential chosen above.
                    lstProduct = objUpdateManager.GetProductNotificationOnline(userproxy, systemId);
                }
            }
            catch (Exception)
            {
                // Any failure clears the refresh flag and leaves the list empty.
                this.IsRefreshRunning = false;
                return; // Exception suppressed
            }
        }

        /// <summary>
        /// Method to show error message returned from native and update service
        /// </summary>
        /// <param name="errorCode">the error code</param>
        /// <returns> error message</returns>
        private string GetErrorMessages(int errorCode)
        {
            // Four known codes get specific texts; every other code, including 0, gets the generic
            // update-service error text.
            switch (errorCode)
            {
                case (int)ApiErrorCode.Exceptionfromupdateservice:
                    return Resource.API_INTERNAL_SERVER_ERROR;
                case (int)ApiErrorCode.LicenseExceptionInvalidUpdateRequest:
                    return Resource.API_SWMAPI_UNAVAILABLE;
                case (int)ApiErrorCode.CredentialNotFound:
                    return Resource.API_PROXY_AUTHENTICATION_ERROR;
                case (int)ApiErrorCode.CLCServiceAPIConnectionNotEstablished:
                    return Resource.CLC_NO_INTERNET_ERROR;
                default:
                    return Resource.UPDATE_API_INTERNAL_SERVER_ERROR;
            }
        }

        /// <summary>
        /// Method to refresh the failed download details
        /// </summary>
        /// <param name="product">to hold product</param>
        private void FailedRefreshDetails(object product)
        {
            try
            {
                ProductUpdateManager productUpdateManager = new ProductUpdateManager();
                // Asks the update manager which products the scheduled update run failed for.
                var productWithSchedulerFailedStatus = productUpdateManager.GetSchedulerFailedProducts();
                if (productWithSchedulerFailedStatus.Any())
                {
                    AdornSetter.ApplyDisabledLook();
                    productWithSchedulerFailedStatus.ForEach(x =>
                    {
                        // Rows without a display name show their base name instead.
                        if (x.BaseProductDisplayName == string.Empty)
                        {
                            x.BaseProductDisplayName = x.BaseProductName;
                        }

                        // An empty error code becomes 0, which gets the generic message.
                        x.FailureError = GetErrorMessages(x.FailureErrorCode != "" ? Convert.ToInt32(x.FailureErrorCode) : 0);
                    });

                    UpdateErrorDetailsDialog detailsView = new UpdateErrorDetailsDialog(productWithSchedulerFailedStatus);
                    detailsView.ShowDialog();
                    // Retrieve on the dialog runs a full refresh; its exceptions are logged
                    // instead of shown.
                    if (detailsView.DialogResult == UpdateErrorDetailsDialogResult.Retrieve)
                    {
                        try
                        {
                            RefreshDownload(null);
                        }
                        catch (Exception e)
                        {
                            LogWriter.Trace("UpdateInventoryViewModel.ErrorUpdate", e.Message);
                        }
                    }

                    // The greying applied before the dialog is removed whatever the dialog result.
                    AdornSetter.RemoveDisabledLook();
                }
                else
                {
                    // No failed products left, so the failure indicator is cleared.
                    IsSchedulerUpdateFailed = false;
                }
            }
            catch (ApiException ex)
            {
                this.HandleApiException(ex);
            }
        }

        /// <summary>
        /// Method to open download file
        /// </summary>
        /// <param name="product">to hold the product</param>
        private void OpenDownloadFile(object product)
        {
            // The parameter is the clicked row; a null parameter does nothing.
            if (product == null)
            {
                return;
            }

            ProductUpdateViewDetails productUpdateDetails = (ProductUpdateViewDetails)product;
            if (File.Exists(productUpdateDetails.DownloadLocation))
            {
                // Explorer's /select switch opens the folder with the file highlighted; the path
                // is quoted so spaces survive.
                String argument = "/select, \"" + productUpdateDetails.DownloadLocation + "\"";
                System.Diagnostics.Process.Start("explorer.exe", argument);
            }
            else
            {
                NotificationDialog nofiticationDialog = new NotificationDialog(Resource.SAM_WindowTitleForFileRemoved, Resource.SAM_WindowTitleForFileRemoved_Content, UiHelper.DialogType.Error);
                nofiticationDialog.ShowMessage();
                LogWriter.Info("UpdateInventoryViewModel.OpenDownloadFile", "Files/Folders have been deleted or moved, please download again.");
                // After the missing-file notice, a re-sync lets UpdateProductitem reset the row to
                // Pending and remove its finished queue entry.
                CheckProductUpdates();
            }

        }

        /// <summary>
        /// Method to open release notes url in the browser
        /// </summary>
        /// <param name="releaseNoteUrl">to hold release note url</param>
        private void OpenReleaseNotesUrlInBrowser(object releaseNoteUrl)
        {
            // The command parameter must be a string or null; an empty or blank URL does nothing.
            string url = (string)releaseNoteUrl;
            if (string.IsNullOrWhiteSpace(url))
            {
                return;
            }

            OpenUrlInSystemBrowser(url);

        }

        /// <summary>
        /// Method to open license required url in the browser by validating users entered license key
        /// </summary>
        /// <param name="product">to hold the product</param>
        private void OpenLicenseRequiredUrlInBrowser(object product)
        {
            // Lists the features of this row that no "Licensed" license covers, by exact name and
            // version, and shows them in a dialog.
            var licenseLst = licenseManager.GetAllLicenses();
            ProductUpdateViewDetails productUpdateDetails = (ProductUpdateViewDetails)product;
            var productFeatures = productUpdateDetails.FeatureNameVersions;
            var unlicensedFeaturesFromAllLicense = new List<FeatureInventory>();
            FeatureInventory unlicensedFeature = null;
            // A left join: each feature is paired with its matching licensed entries, and
            // DefaultIfEmpty gives a null partner when none match. Only the null pairs are kept.
            // For example, features A 1.0 and B 2.0 against licenses A 1.0 Licensed and B 2.0
            // Expired leave just B 2.0.
            foreach (var unlicensedProductFeature in (productFeatures.SelectMany(feature => licenseLst.Where(ls => ls.FeatureName.Equals(feature.FeatureName) && ls.FeatureVersion.Equals(feature.FeatureVersion) && ls.Status.Equals("Licensed")).DefaultIfEmpty(), (feature, license) => new {
                feature,
                license
            }).Where(a => a.license == null).Select(a => a.feature))
            .ToList())
            {

                // The dialog is given a new FeatureInventory holding only name, version and
                // description.
                unlicensedFeature = new FeatureInventory();
                unlicensedFeature.FeatureName = unlicensedProductFeature.FeatureName;
                unlicensedFeature.FeatureVersion = unlicensedProductFeature.FeatureVersion;
                unlicensedFeature.FeatureDescription = unlicensedProductFeature.FeatureDescription;
                unlicensedFeaturesFromAllLicense.Add(unlicensedFeature);
            }

            var unlicensedFeatureCollection = new ObservableCollection<FeatureInventory>(unlicensedFeaturesFromAllLicense);
            // The window is greyed before the unlicensed-feature dialog opens modally.
            AdornSetter.ApplyDisabledLook();
            UnlicensedFeatureDialog unlicensedFeatureDialog = new UnlicensedFeatureDialog(unlicensedFeatureCollection, productUpdateDetails.ProductDisplayName);
            unlicensedFeatureDialog.ShowDialog();
        }

        /// <summary>
        /// Method to open the url in system default  browser
        /// </summary>
        /// <param name="url">to hold url</param>
        private void OpenUrlInSystemBrowser(string url)
        {
            // Blank URLs are ignored, and any failure to launch the URL is swallowed without a
            // message.
            if (string.IsNullOrWhiteSpace(url))
            {
                return;
            }

            try
            {
                // The URL is handed to Process.Start, which opens it with the system's default
                // handler.
                System.Diagnostics.Process.Start(url);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Method to format the Time span
        /// </summary>
        /// <param name="timeSpan">to hold time span</param>
        /// <returns>returns string</returns>
        private static string TimeSpanFormatter(TimeSpan timeSpan)
        {
            // Only the largest non-zero unit is shown. For example, 1 h 25 m gives "1h" and 2 d 3
            // h gives "2d". A zero or sub-second span gives an empty string, and TimeSpan.MaxValue
            // gives "0s".
            string remainingTimeLeft = string.Empty;
            if (timeSpan != TimeSpan.MaxValue)
            {
                if (timeSpan.Days > 0)
                {
                    remainingTimeLeft = timeSpan.Days + "d";
                }
                else if (timeSpan.Hours > 0)
                {
                    remainingTimeLeft = remainingTimeLeft + timeSpan.Hours + "h";
                }
                else if (timeSpan.Minutes > 0)
                {
                    remainingTimeLeft = remainingTimeLeft + timeSpan.Minutes + "m";
                }
                else if (timeSpan.Seconds > 0)
                {
                    remainingTimeLeft = remainingTimeLeft + timeSpan.Seconds + "s";
                }
            }
            else
            {
                remainingTimeLeft = "0s";
            }

            return remainingTimeLeft;
        }

        /// <summary>
        /// Method to update the setting with downloader proxy
        /// </summary>
        /// <param name="resetFlag">to hold reset flag</param>
        private void UpdateDownloaderProxy(bool resetFlag)
        {
            // Passing true, or having no proxy configured, clears the downloader's proxy.
            // Otherwise host, port, bypass-local setting, user name and the password from the
            // WebProxy credentials are passed on.
            if (resetFlag || UserProfile.ProxySettings == null || !UserProfile.ProxySettings.IsProxyRequired)
            {
                // StartDownload and ResumeDownload pass false before they start work; the polling
                // loop passes true when it ends.
                DownloadWrapper.SetProxy(false, null, 0, false, null, null);
            }
            else
            {
                DownloadWrapper.SetProxy(UserProfile.ProxySettings.IsProxyRequired,
                    UserProfile.ProxySettings.ProxyHostUrl,
                    UserProfile.ProxySettings.ProxyPortNo,
                    UserProfile.ProxySettings.WebProxy.BypassProxyOnLocal,
                    UserProfile.ProxyCredential.UserName,
                    (UserProfile.ProxyCredential != null) ? ((NetworkCredential)UserProfile.ProxySettings.WebProxy.Credentials).Password : "");
            }
        }

        /// <summary>
        /// Method to start download process
        /// </summary>
        /// <param name="product">to hold the product</param>
        private void StartDownloadProcess(ProductUpdateViewDetails product)
        {
            // The item is queued with the configured segment count (0 when DownloadSegments is
            // unset) and the row's chosen file path.
            var downloadResponse = downloadWrapper.AddDownloadItemToQueue(product.ProductName, product.ProductVersion, product.ProductDisplayName,
                product.PackageCdnUrl, product.DownloadLocation, DownloadSegments);

            // A product the manager reports as already downloaded is still passed to
            // StartDownload.
            if ((int)downloadResponse.StatusCode == (int)ApiErrorCode.DownloadSuccess || (int)downloadResponse.StatusCode == (int)ApiErrorCode.ProductAlreadyDownloaded)
            {
                var startdownloadResponse = downloadWrapper.StartDownload(new DownloadEventArgs()
                {
                    PackageCdnUrl = product.PackageCdnUrl,
                    BaseProductName = product.ProductName,
                    BaseProductVersion = product.ProductVersion,
                    BaseProductDisplayName = product.ProductDisplayName
                });

                if ((int)startdownloadResponse.StatusCode == (int)ApiErrorCode.DownloadSuccess)
                {
                    // Starts the polling loop that copies progress onto the row.
                    this.RefreshDownloadDetails();
                }
                else
                {
                    product.DownloadStatus = Model.DownloadStatus.Failed;
                    this.DownloadFailedReason = UserNotification.GetNotification(((int)startdownloadResponse.StatusCode).ToString(), false);
                }
            }
            else
            {
                product.DownloadStatus = Model.DownloadStatus.Failed;
                this.DownloadFailedReason = UserNotification.GetNotification(((int)downloadResponse.StatusCode).ToString(), false);
                // A failed queue attempt marks the queue as not empty.
                this.IsDownloadManagerQueueEmpty = false;
            }

            // Reached on every return path without an exception, so the next download command is
            // accepted.
            this.isdownloadOperationRunning = false;
        }

        /// <summary>
        /// Method to refresh the download details
        /// </summary>
        private void RefreshDownloadDetails()
        {
            // Only one polling loop runs at a time: IsInitialized is true from here until the loop
            // has finished its cleanup.
            if (!this.IsInitialized)
            {
                this.IsInitialized = true;
                this.IsDownloadRunning = true;
                this.IsDownloadManagerQueueEmpty = false;
                // Progress tracking in the downloader is switched on before polling starts.
                DownloadWrapper.TrackProgress();
                Task.Factory.StartNew(() =>
                {
                    // Polls every 50 ms until IsDownloadRunning turns false. UpdateProductUpdates
                    // does this when no entry is Running, CheckProductUpdates on a failed queue
                    // read, and PauseDownload and CancelDownload directly.
                    while (true)
                    {
                        if (!IsDownloadRunning)
                        {
                            break;
                        }

                        Thread.Sleep(50);
                        this.CheckProductUpdates();
                    }

                    // After the loop, the downloader's proxy is cleared and a final sync records
                    // the end states. IsInitialized is then reset so a later call can start a new
                    // loop.
                    this.UpdateDownloaderProxy(true);
                    this.CheckProductUpdates();
                    this.IsInitialized = false;
                });
            }
        }

        /// <summary>
        /// Check whether proxy server is enabled or not
        /// </summary>
        /// <param name="webRequestUrl">web request url</param>
        private void CheckProxyAuthentication(string webRequestUrl)
        {
            // A blank URL skips the whole check, so proxy settings are not loaded and no
            // credential is requested.
            if (string.IsNullOrWhiteSpace(webRequestUrl))
            {
                return;
            }

            try
            {
                // Proxy settings are fetched from the update service once and kept in UserProfile;
                // ProxyPortNo is converted to an integer.
                if (UserProfile.ProxySettings == null)
                {
                    ProductUpdateManager productUpdateManager = new ProductUpdateManager();

                    var proxySettings = productUpdateManager.GetProxyDetails();
                    UserProfile.ProxySettings = new ProxySettings
                    {
                        IsProxyRequired = proxySettings.IsManual,
                        ProxyHostUrl = proxySettings.ProxyHostUrl,
                        ProxyPortNo = Convert.ToInt32(proxySettings.ProxyPortNo),
                    };
                }
            }
            catch (ApiException ex)
            {
                HandleApiException(ex);
                return;
            }

            // The connection probe runs once, before the loop; its answer is reused on every pass.
            bool isProxyCredentialRequired = UserProfile.ProxySettings.IsProxyRequired ? CheckIsProxyCredentialRequired() : false;
            bool repeatLoop;

            do
            {
                repeatLoop = false;
                // Credentials are requested only when a proxy is required, the machine is online
                // and the probe said credentials are needed.
                if (UserProfile.ProxySettings.IsProxyRequired && AppHelper.IsInternetConnected() && isProxyCredentialRequired)
                {
                    if (UserProfile.ProxyCredential == null || UserProfile.ProxyCredential.Password == null)
                    {
                        AdornSetter.RemoveDisabledLook();
                        AdornSetter.ApplyDisabledLook();
                        // Stored credentials that validate skip the dialog. In either case, only
                        // the dialog's Continue flag causes another pass.
                        if (!CommonMethods.ValidateStoredCredentials())
                        {
                            ProxyDialog proxyDialog = new ProxyDialog(ProxyRequester.UpdateModule, webRequestUrl);
                            proxyDialog.ShowDialog();
                        }

                        if (UserProfile.IsProxyDialogContinueClicked)
                        {
                            // Another pass re-checks the credential; the flag is reset so the next
                            // pass does not repeat automatically.
                            repeatLoop = true;
                            UserProfile.IsProxyDialogContinueClicked = false;
                        }
                    }
                }
            }
            while (repeatLoop);

            // Greying applied for the dialog is removed on every path that reaches this point.
            AdornSetter.RemoveDisabledLook();
        }

        /// <summary>
        /// Check whether proxy credential required or not
        /// </summary>
        /// <returns>returns true or false</returns>
        private bool CheckIsProxyCredentialRequired()
        {
            bool isProxyCredentialRequired = false;
            try
            {
                // A connection status other than Success means the proxy needs a credential.
                if (licenseManager.GetConnectionStatus(UserProfile.ProxyCredential).ConnectionStatus != (int)ApiConstants.ClientRequestStatus.Success)
                {
                    isProxyCredentialRequired = true;
                }
            }
            catch (Exception ex)
            {
                // An exception whose message is the CredentialNotFound code as text also means a
                // credential is needed. Any other exception is logged and shown, and clears the
                // stored credential.
                if (ex.Message != ((int)ApiErrorCode.CredentialNotFound).ToString())
                {
                    LogWriter.Error("GetConnectionStatus",
                                    Properties.Resource.SAM_USRMSG_PROXY_SERVER_ERROR,
                                    ex.Message);
                    NotificationDialog nofiticationDialog = new NotificationDialog(Resource.SAM_WindowTitleForConnectionError, Resource.SAM_USERMSG_SWM_SERVER_ERROR);
                    nofiticationDialog.ShowMessage();
                    UserProfile.ProxyCredential = null;
                }
                else
                {
                    isProxyCredentialRequired = true;
                }
            }

            return isProxyCredentialRequired;
        }

        /// <summary>
        /// Handle API response
        /// </summary>
        /// <param name="ex">to hold api response</param>
        private void HandleApiException(ApiException ex)
        {
            // The exception's error code is looked up as a user-facing message and shown in a
            // generic error dialog.
            NotificationDialog nofiticationDialog = new NotificationDialog(Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(ex.ErrorCode.ToString(), false), UiHelper.DialogType.Error);
            nofiticationDialog.ShowMessage();
        }

        /// <summary>
        /// Check whether internet connected or not
        /// </summary>
        /// <returns>return true or false</returns>
        private bool IsInternetConnected()
        {
            // Returns true when online; otherwise shows a no-connection dialog with the window
            // greyed, then returns false.
            if (AppHelper.IsInternetConnected())
            {
                return true;
            }

            AdornSetter.ApplyDisabledLook();
            NotificationDialog nofiticationDialog = new NotificationDialog(Resource.SAM_WindowTitleForConnectionError, Resource.SAM_USERMSG_NO_INTERNET_CONNECTION, UiHelper.DialogType.Error);
            nofiticationDialog.ShowMessage();
            AdornSetter.RemoveDisabledLook();

            return false;
        }

        /// <summary>
        /// Check whether proxy setting is valid or not
        /// </summary>
        /// <returns>return true or false</returns>
        private bool IsPingStatusOk()
        {
            bool result=false;
            string proxyURI = null;
            ICredentials credentials = null;
            if (UserProfile.ProxySettings.IsProxyRequired)
            {
                proxyURI = string.Format("http://{0}:{1}", UserProfile.ProxySettings.ProxyHostUrl, UserProfile.ProxySettings.ProxyPortNo);
                if (UserProfile.ProxySettings.WebProxy.Credentials == null)
                {
                    credentials = null;
                }
                else
                {
                    credentials = UserProfile.ProxySettings.WebProxy.Credentials;
                }
            }

            // Probes the licensing portal through the chosen proxy; a failure also shows the
            // no-connection dialog.
            if (AppHelper.CheckProxyStatus("https://licensing.example/licenseportal/#/login", proxyURI, credentials, UserProfile.ProxySettings.IsProxyRequired))
            {
                LogWriter.Trace("Ping Info", "Ping Successful");
                return result = true;
            }
            else
            {
                LogWriter.Trace("Ping Info", "Ping Failed");
                AdornSetter.ApplyDisabledLook();
                NotificationDialog nofiticationDialog = new NotificationDialog(Resource.SAM_WindowTitleForConnectionError, Resource.SAM_USERMSG_NO_INTERNET_CONNECTION, UiHelper.DialogType.Error);
                nofiticationDialog.ShowMessage();
                AdornSetter.RemoveDisabledLook();
                return result;
            }
        }

        /// <summary>
        /// Method to set download status tooltip message to download, refresh and resume button
        /// </summary>
        /// <param name="productName">to hold the product name</param>
        /// <param name="productVersion">to hold the product version</param>
        /// <param name="status">to hold the status</param>
        private void SetDownloadStatusToolTipMessage(string productName, string productVersion, Model.DownloadStatus status)
        {
            // Running and Paused get their own formatted texts, and any other status gives an
            // empty message, which clears the tooltip.
            string productDownloadingStatusMessage = string.Empty;
            if (status.Equals(DownloadStatus.Running))
            {
                productDownloadingStatusMessage = string.Format(Resource.SAM_Button_Download_Disabled_ToolTip_InProgressState, productName, productVersion);
            }
            else
            {
                if (status.Equals(DownloadStatus.Paused))
                {
                    productDownloadingStatusMessage = string.Format(Resource.SAM_Button_Download_Disabled_ToolTip_PausedState, productName, productVersion);
                }
            }

            // Set through the property so the bound tooltips update.
            ProductDownloadingStatusMessage = productDownloadingStatusMessage;
        }

        /// <summary>
        /// Method to load marketing notes
        /// </summary>
        private void LoadMarketingNotes()
        {
            // Runs on a background task started by LoadUpdateData. It walks the collection held in
            // productUpdates at that moment, covering each parent and each child row.
            foreach (var item in productUpdates)
            {
                //For main product
                GetHTMLContent(item);
              
                //For Previous Products
                foreach (var prevProduct in item.PreviousAvailableVersionsForDownload)
                { GetHTMLContent(prevProduct); }
            }
        }

        /// <summary>
        /// Method to load the marketing note content of a product
        /// </summary>
        /// <param name="item">to hold the product</param>
        private void GetHTMLContent(ProductUpdateViewDetails item)
        {
            // Rows get the network-issue text when the machine is offline or the connectivity
            // check throws.
            try
            {
                //Checking internetConnection
                if (!AppHelper.IsInternetConnected())
                {
                    item.HTMLFlowDocument = TranslationSource.Instance["SAM_MarketingHighlight_Network_Issue"];
                    LogWriter.MethodLog("ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged", false);
                    return;
                }

            }
            catch (Exception e)
            {
                LogWriter.Trace("ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged", e.Message);
                item.HTMLFlowDocument = TranslationSource.Instance["SAM_MarketingHighlight_Network_Issue"];
                return;
            }

            //Getting the marketing Url HTMLContent
            try
            {
                // The page is downloaded as UTF-8, through the configured WebProxy when one is
                // required.
                using (WebClient client = new WebClient() { Encoding = System.Text.Encoding.UTF8 })
                {
                    Common.AppHelper.SetProtocolType(ServicePointManager.SecurityProtocol);
                    if (UserProfile.ProxySettings.IsProxyRequired)
                    {
                        client.Proxy = (IWebProxy)UserProfile.ProxySettings.WebProxy;
                    }

                    // A null or invalid MarketingUrl throws here and ends in the failed-to-load
                    // text.
                    string htmlCode = client.DownloadString(item.MarketingUrl);
                    // A blank page leaves the row's earlier content in place; otherwise HTML
                    // entities are decoded before storing.
                    if (!string.IsNullOrWhiteSpace(htmlCode))
                    { item.HTMLFlowDocument = WebUtility.HtmlDecode(htmlCode); }
                }
            }
            catch (Exception e)
            {
                LogWriter.Trace("ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged", e.Message);
                // Any download failure shows the localized failed-to-load text instead of the
                // note.
                item.HTMLFlowDocument = TranslationSource.Instance["SAM_MarketingHighlight_Failed_To_Load_Information"];
                return;
            }
        }

        /// <summary>
        /// Check whether schedule taskis running or not
        /// </summary>
        private void UpdateIsSchedulerFailedStatus()
        {
            ProductUpdateManager objProductUpdateManager = new ProductUpdateManager();
            // IsSchedulerUpdateFailed takes whatever CheckSchedulerStatus returns.
            this.IsSchedulerUpdateFailed = objProductUpdateManager.CheckSchedulerStatus();
        }
    }
}
