/*
 * Backs the licenses tab. It reads all licenses, their details and grace details from the
 * licensing manager and groups them by base product into LicenseInventory rows. Each row holds its
 * FeatureInventory list, with stackable features summed by name and version and folded under lead
 * rows, plus an action list bound to dialog-opening commands. The rows are rebuilt by GetLicenses
 * at construction, whenever LicensingManager raises LicenseUpdated with status "0", and at the end
 * of a refresh pass that may apply portal license notifications. Each rebuild reapplies the last
 * column sort and tries to restore the previous row selection. The updateCache and
 * onlineLicenseRequestRefresh flags are instance state shared between handlers; they are lowered
 * around post-dialog refresh calls and restored afterwards.
 */
using TimerServiceControl;
using OfflineLicensingParse;
using Evvedor.Common.Configuration;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Downloader;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Comparer;
using Evvedor.Ui.Constants;
using Evvedor.Ui.Events;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.ExternalInterface.MLDA.Model;
using Evvedor.Ui.ExternalInterface.Updates;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Services;
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;
using Evvedor.Ui.ViewModel.Localization;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// View model for the licenses tab. The parameterless constructor does the full setup and
    /// subscribes to static timer and licensing events; the string constructor does none of it.
    /// </summary>
    public class LicenseInventoryViewModel : ViewModelBase
    {
        #region Data members

        /// <summary>
        /// Key used to register RefreshMachineTagEventHandler with SwmEventPublisher. The same key
        /// raises the "LicenseInventoryRefresh" notification at construction and after each online
        /// refresh pass.
        /// </summary>
        private const string MachineTag = "MachineTagEvent";

        private readonly LicensingManager licensingManager;
        /// <summary>
        /// Previous non-null selection, kept current by the SelectedFeature setter. It is used to
        /// reselect the matching row, by feature name and version, after the grid is rebuilt or a
        /// dialog asks for a rollback.
        /// </summary>
        private LicenseInventory lastSelectedFeature;
        private ObservableCollection<LicenseInventory> licenseInventories = new ObservableCollection<LicenseInventory>();
        private LicenseInventory selectedFeature;
        private readonly UpdateInventoryViewModel updateInventory;
        private readonly NotifyIconNotificationService _notificationService;
        /// <summary>
        /// When true, RefreshLicenseInventoryHandler processes portal license notifications and
        /// rebuilds the grid. The post-dialog handlers set it false for their refresh call and back
        /// to true afterwards, and RefreshLicense forces it true before a timer refresh.
        /// </summary>
        bool onlineLicenseRequestRefresh = true;
        /// <summary>
        /// When true, GetLicenses writes the summed stackable quantities to LicensedQuantityCache.
        /// It is cleared together with onlineLicenseRequestRefresh around post-dialog refresh
        /// calls.
        /// </summary>
        bool updateCache = true;
        /// <summary>
        /// Lets ShowUpdateNotificationDialogIfNeeded show its dialog at most once per instance.
        /// </summary>
        bool isLaunched=true;
        /// <summary>
        /// Culture for N0 number formatting in stackable lead names and used/licensed summaries. It
        /// is assigned after the constructor's first GetLicenses call; while it is null,
        /// int.ToString falls back to the thread's current culture.
        /// </summary>
        CultureInfo currentCulture;
        #endregion
        #region Constructor
        public LicenseInventoryViewModel()
        {
            // Commands are created before the initial load so their properties are set when the
            // first rows appear.
            ActivateCommand = new BaseCommand(ActivateNewButtonClickHandler);
            ViewLicenseDetailsCommand = new BaseCommand(ShowLicenseDetails);
            LicenseInventoryOnSortingCommand = new BaseCommand(LicenseInventoryOnSorting);

            // The manager must exist before GetLicenses, which calls it at once. With this line
            // moved below, the call would throw a NullReferenceException inside GetLicenses, which
            // is caught there and shown as an error dialog.
            licensingManager = new LicensingManager();
            LicenseInventories = GetLicenses();
            RefreshLicenseInventoryCommand = new BaseCommand(RefreshLicenseInventoryHandler);
            SwmEventPublisher<object>.AddEvent(MachineTag, RefreshMachineTagEventHandler);
            ConnectionOption currentConnectionOption = GetCurrentLicensingConnectionOption();
            // Online licensing counts as enabled only when a current connection option exists and
            // its Guid is not the string "0". A failed lookup returns null and so disables it.
            UserProfile.IsOnlineLicensingEnabled = null != currentConnectionOption && !currentConnectionOption.Guid.Equals("0");
            // Without a current option, the portal address falls back to the built-in default;
            // otherwise the option's own portal URL is used.
            SamConstants.LicensingPortalAddress = currentConnectionOption == null ? "https://licensing.example/licenseportal/#/login" : currentConnectionOption.LicPortalUrl;
            currentCulture = CultureInfo.CurrentUICulture;
            // Raised once at start-up, so everything listening on the tag receives an initial
            // refresh notification.
            SwmEventPublisher<object>.RaiseEvent(MachineTag, this, new SwmEventArgs<object>("LicenseInventoryRefresh"));
            // Must be created before ShowUpdateNotificationDialogIfNeeded at the end of the
            // constructor, which reads its latest update details.
            updateInventory = new UpdateInventoryViewModel();
            _notificationService = new NotifyIconNotificationService(App._notifyIcon);

            // The timer's RefreshLicense event drives periodic background refreshes; the handler
            // skips them while the main window owns any window.
            TimerService.RefreshLicense += RefreshLicense;
            TimerService.StartTimer();
            // Static event; only updates with status "0" lead to a rebuild.
            LicensingManager.LicenseUpdated += LicensingManagerLicenseUpdated;
            // May open a modal update dialog, so the constructor does not return until that dialog
            // is closed.
            ShowUpdateNotificationDialogIfNeeded();
        }

        /// <summary>
        /// Ignores its argument and does none of the setup above. Commands, manager,
        /// updateInventory and notification service stay null, and no events are subscribed; only
        /// the field initializers and the base constructor run.
        /// </summary>
        public LicenseInventoryViewModel(string test) { }

        #endregion
        #region Public Event

        /// <summary>
        /// Registered with SwmEventPublisher under MachineTag in the constructor.
        /// </summary>
        public event SwmEventHandler<object> RefreshMachineTagEventHandler;

        #endregion
        #region Interface

        public ICommand ActivateCommand { get; set; }
        public ICommand ViewLicenseDetailsCommand { get; set; }

        /// <summary>
        /// Sort being applied by LicenseInventoryOnSorting; it is copied to PreviousSortDescription
        /// once the rows are rebuilt.
        /// </summary>
        public SortDescription CurrentSortDescription { get; set; }
        /// <summary>
        /// GetLicenses results and sorts are always assigned as a new collection. The setter raises
        /// PropertyChanged so the grid rebinds to it.
        /// </summary>
        public ObservableCollection<LicenseInventory> LicenseInventories
        {
            get => licenseInventories;
            set
            {
                licenseInventories = value;
                OnPropertyChanged(nameof(LicenseInventories));
            }
        }

        public ICommand LicenseInventoryOnSortingCommand { get; private set; }

        /// <summary>
        /// Last applied sort. Its name and direction decide whether a click on the same header
        /// toggles. LicensingManagerLicenseUpdated flips it before re-sorting so that the same
        /// order comes back.
        /// </summary>
        public SortDescription PreviousSortDescription { get; set; }

        public ICommand RefreshLicenseInventoryCommand { get; set; }

        public LicenseInventory SelectedFeature
        {
            get => selectedFeature;
            // Only a non-null old value is remembered as lastSelectedFeature. Example: with A
            // selected, setting null stores A as last; then setting B keeps A as last; then
            // setting C stores B.
            set
            {
                if (null != selectedFeature)
                {
                    lastSelectedFeature = selectedFeature;
                }
                selectedFeature = value;
                OnPropertyChanged(nameof(SelectedFeature));
            }
        }

        public string TabName => Resource.SAM_TabHeader_Licenses;

        /// <summary>
        /// Key format is "name-version", e.g. feature "Solver" with version "2.1" gives
        /// "Solver-2.1". UpdateStackableList builds the same string to look entries up, so both
        /// must change together.
        /// </summary>
        private string GenerateFeatureNameAndVersionKey(FeatureInventory featureInInventory)
        {
            return string.Format("{0}-{1}", featureInInventory.FeatureName, featureInInventory.FeatureVersion);
        }
        #endregion
        #region Public Methods in LICENSE TAB
        /// <summary>
        /// Each group of licenses sharing a BaseProductName becomes one LicenseInventory. Its
        /// header fields come from the group's first license, its features are mapped
        /// FeatureInventory items with stackable ones folded under lead rows, and its actions
        /// depend on grace state and on the details for that base product. Returns a new collection
        /// sorted by BaseProductName. On any exception it logs, shows an error dialog and returns
        /// the rows built before the failure.
        /// </summary>
        public ObservableCollection<LicenseInventory> GetLicenses()
        {
            ObservableCollection<LicenseInventory> licenseInventories = new ObservableCollection<LicenseInventory>();
            try
            {
                // The three manager queries run in this order, and an exception from any of them
                // lands in the catch below. ToList enumerates each list of details once, instead
                // of re-reading it inside every per-group filter.
                var licList = licensingManager.GetAllLicenses();   //To get all the licenses from CLC
                var licDetails = licensingManager.GetAllLicenseDetails().ToList();
                var gracelicDetails = licensingManager.GetGraceLicenseDetails().ToList();

                // Licenses without a base product become their own group, keyed by ProductName.
                // The Select is used only for its assignment, and ToList forces it to run. Without
                // ToList the lazy query would never execute, and such licenses would be grouped
                // under a null or empty key.
                licList.Where(w => w.BaseProductName == string.Empty || w.BaseProductName == null).Select(w => w.BaseProductName = w.ProductName).ToList();  // Common good catalog license -- BaseProductName is null needs to be handled

                // GroupBy keeps groups in first-appearance order and never yields an empty group,
                // so FirstOrDefault below always returns a license.
                var baseProductList = licList.GroupBy(lics => lics.BaseProductName);    // Grouping licences based on BaseProductName

                // An empty license list produces no rows, and an empty collection is returned.
                if (null != baseProductList && baseProductList.Any())
                {
                    foreach (var licenseTemp in baseProductList)
                    {
                        LicenseInventory licInv = new LicenseInventory();
                        // Maps each license in the group to a feature row; for an "Unlicensed"
                        // status the type and expiry show the N/A text. A feature is flagged
                        // expiring soon only when its status is not "Unlicensed", its expiry is
                        // present and not "Unknown" or "Never", and its days left are at most
                        // ExpiringSoonFlagDay, e.g. 12 days left with a setting of 30. It is
                        // marked a bundle license when another license in the group shares its
                        // non-empty activation ID and differs in both feature name and version.
                        List<FeatureInventory> featureList = licenseTemp.Select((lic, index) =>
                        new FeatureInventory()
                        {
                            FeatureName = lic.FeatureName,
                            FeatureVersion = lic.FeatureVersion,
                            GraceStatus = lic.GraceStatus,
                            FeatureDescription = lic.FeatureDescription,
                            LicenseType = lic.Status.Equals("Unlicensed") ? Resource.Sam_NA_TextMessage : TranslationSource.Instance[lic.LicenseType],
                            Status = TranslationSource.Instance[lic.Status],
                            ExpiresOn = (lic.Status.Equals("Unlicensed")) ? Resource.Sam_NA_TextMessage : TranslationSource.Instance[UiHelper.FormatActionDate(lic.Expires, true)],
                            IsFeatureExpiringSoon = !lic.Status.Equals("Unlicensed") && !string.IsNullOrWhiteSpace(lic.Expires) &&
                                !(lic.Expires.Equals("Unknown") || lic.Expires.Equals("Never")) &&
                                (UiHelper.NumberOfDaysLeft(lic.Expires) <= ExpiringSoonFlagDay),
                            ActivationId = lic.ActivationId,
                            IsBundleLicense = !string.IsNullOrEmpty(lic.ActivationId) && licenseTemp.Any(a => a.FeatureName != lic.FeatureName && a.FeatureVersion != lic.FeatureVersion && a.ActivationId == lic.ActivationId),
                            LicensedQuantity = lic.LicensedQuantity,
                            MaxCount = lic.MaxCount,
                            IsStackable = lic.IsStackableLicense,
                            ConnectedCount = lic.ConnectedCount
                        }).ToList();

                        // Totals are computed from the stackable rows before they are removed from
                        // featureList, so the dictionary still sees every individual entry.
                        Dictionary<string, StackableQuantity> licensedQtyDictionary = UpdateLicensedQtyDictionary(featureList.Where(x => x.IsStackable));
                        // Post-dialog refreshes clear updateCache, so only the other rebuilds push
                        // these totals to the shared LicensedQuantityCache instance.
                        if (updateCache)
                        {
                            foreach (KeyValuePair<string, StackableQuantity> entry in licensedQtyDictionary)
                            {
                                LicensedQuantityCache.GetInstance().UpdateLicensedQuantityCache(entry.Key, entry.Value.licensedQty, entry.Value.maxCount);
                            }
                        }
                        // When the group has stackable features, they are taken out of featureList
                        // and replaced by one lead row per name and version, each holding its
                        // entries as children. The counts and ordering below therefore see lead
                        // rows, not individual stackable entries.
                        if (featureList.Where(w => w.IsStackable).OrderBy(x => x.FeatureName).ToList().Count > 0)
                        {
                            List<FeatureInventory> orderedListForStackable = featureList.Where(w => w.IsStackable).OrderBy(x => x.FeatureName).ToList();
                            featureList.RemoveAll(r => r.IsStackable == true);
                            UpdateStackableList(orderedListForStackable, featureList, licensedQtyDictionary);
                        }

                        // Counted after the stackable fold, so each stackable name and version
                        // counts once, through the status of its first entry. Example: two
                        // licensed plain features, one unlicensed plain feature and two licensed
                        // entries of one stackable feature leave four rows and a count of three.
                        int numberOfLicensedFeatures = featureList.Count(x => x.Status == TranslationSource.Instance["Licensed"]);

                        LicenseListItem licneseInv = licenseTemp.FirstOrDefault();
                        // Grace state for the action menu: 1 when any license in the group reports
                        // GraceStatus 1, otherwise 0, possibly raised to 2 below.
                        int graceStatus = licenseTemp.Any(x => x.GraceStatus == 1) ? 1 : 0;
                        // True when any grace detail matches a feature row of this group by name
                        // and version. SelectMany yields one item per matching pair, and Any only
                        // checks that there was at least one.
                        bool graceDetailStatus = gracelicDetails.SelectMany(grace => featureList.Where(ls => ls.FeatureName.Equals(grace.FeatureName) && ls.FeatureVersion.Equals(grace.FeatureVersion)), (grace, feature) => grace).ToList().Any();
                        int hasGraceExpire = licenseTemp.Any(x => x.GraceStatus == 2) ? 1 : 0;

                        // Example: with no license at GraceStatus 1, one at GraceStatus 2 and a
                        // matching grace detail, graceStatus becomes 2. With GraceStatus 2 but no
                        // matching detail it stays 0, and both grace actions are collapsed.
                        if (graceDetailStatus && graceStatus == 0 && hasGraceExpire == 1)
                        {
                            // Grace Expire and grace dialog is available then show the grace with out start button.
                            graceStatus = 2;
                        }
                        // Only details whose base product name equals the group's feed the
                        // deactivate check in GetLicenseActions.
                        licInv.LicenseActions = GetLicenseActions(graceStatus, graceDetailStatus, licDetails.Where(lic => lic.BaseProductName == licneseInv.BaseProductName).ToList());
                        // The display text falls back to ProductName when the base product has no
                        // display name.
                        licInv.Product = string.IsNullOrWhiteSpace(licneseInv.BaseProductDisplayName) ? licneseInv.ProductName : licneseInv.BaseProductDisplayName;
                        licInv.FeatureName = licneseInv.FeatureName;
                        licInv.Version = licneseInv.FeatureVersion;
                        licInv.BaseProductName = licneseInv.BaseProductName;
                        licInv.Status = licneseInv.Status;
                        licInv.ActivationId = licneseInv.ActivationId;
                        licInv.LicenseType = licneseInv.LicenseType;
                        // Reads as the licensed count, the separator text from resources, and the
                        // total number of rows after folding.
                        licInv.LicensedFeaturesString = numberOfLicensedFeatures + " " + Resource.SAM_OF_StringText + " " + featureList.Count;
                        // Features are shown sorted by name; stackable leads sort by their name,
                        // which may include the max count.
                        licInv.FeatureInventories = new ObservableCollection<FeatureInventory>(featureList.OrderBy(x => x.FeatureName));
                        // Stackable entries contribute only through their lead rows, which are
                        // created with IsFeatureExpiringSoon false.
                        licInv.ExpiringSoon = featureList.Where(m => m.IsFeatureExpiringSoon).Count() > 0 ? true : false;
                        licenseInventories.Add(licInv);
                    }
                }
            }
            catch (Exception errException)
            {
                // Logged at info level, with the exception message filling the format's first
                // slot.
                LogWriter.Info("LicenseInventoryViewModel.GetLicenses ", "Exception occurred on CLC call, response code {0} received for {1}.", errException.Message, "GetAllLicenses");
                // Resets the backing field without raising PropertyChanged. The local rows built
                // before the failure are still returned below, and every caller assigns that
                // result back through the property.
                this.licenseInventories = new ObservableCollection<LicenseInventory>();
                NotificationDialog notificationDialog = new NotificationDialog(Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(errException.Message, false), UiHelper.DialogType.Error);
                notificationDialog.ShowMessage();
            }
            // Ordered by BaseProductName with the default string comparer. The user's column sort
            // is reapplied separately by LicensingManagerLicenseUpdated.
            return new ObservableCollection<LicenseInventory>(licenseInventories.OrderBy(x =>
            x.BaseProductName));
        }

        /// <summary>
        /// For each distinct name and version, builds a lead row that reuses the first entry's
        /// version, status and description. The lead shows the max count in its name when it is
        /// positive, summarises the first entry's connected count against the summed licensed
        /// quantity, and keeps all matching entries as children. Leads are appended to featureList.
        /// Example: Solver 2.1 entries with connected count 3 and a dictionary total of 8 give one
        /// lead whose summary formats 3 and 8.
        /// </summary>
        private void UpdateStackableList(List<FeatureInventory> stackableList, List<FeatureInventory> featureList, Dictionary<string, StackableQuantity> licensedQtyDictionary)

        {
            // Null or empty input leaves featureList unchanged.
            if (stackableList == null || stackableList.Count < 1)
            {
                return;
            }
            foreach (FeatureInventory item in stackableList.GroupBy(g => new
            {
                g.FeatureName,
                g.FeatureVersion
            })
                .Select(x => x.First()).ToList())
            {
                // Falls back to zero licensed quantity and the entry's own max count when no total
                // exists for the key. The key must match the format of
                // GenerateFeatureNameAndVersionKey.
                if (!licensedQtyDictionary.TryGetValue(string.Format("{0}-{1}", item.FeatureName, item.FeatureVersion), out StackableQuantity dictItem))
                {
                    dictItem = new StackableQuantity(0, item.MaxCount);
                }
                FeatureInventory stackLicLead = new FeatureInventory()
                {
                    FeatureName = dictItem.maxCount > 0 ? string.Format(Resource.SAM_Activation_FeatureNameWithMaxCount, item.FeatureName, GetCultureFormattedString(dictItem.maxCount)) : item.FeatureName,
                    FeatureVersion = item.FeatureVersion,
                    GraceStatus = item.GraceStatus,
                    FeatureDescription = item.FeatureDescription,
                    LicenseType = string.Empty,
                    Status = item.Status,
                    ExpiresOn = string.Empty,
                    IsFeatureExpiringSoon = false,
                    ActivationId = string.Empty,
                    IsBundleLicense = false,
                    SummarizeTexts = GetUsedAndLicensedQuantity(item.ConnectedCount, dictItem.licensedQty), // Summarized license text
                    MaxCount = dictItem.maxCount,
                    IsStackable = item.IsStackable,
                    StackableInventories = new ObservableCollection<FeatureInventory>(stackableList.Where(w => w.FeatureName == item.FeatureName && w.FeatureVersion == item.FeatureVersion).OrderBy(x => x.FeatureName).ToList())
                };
                // Leads go after the non-stackable rows; GetLicenses sorts the whole list by name
                // afterwards.
                featureList.Add(stackLicLead);
            }
        }

        /// <summary>
        /// Sums LicensedQuantity per "name-version" key, counting only entries that have a quantity
        /// and whose translated status equals Resource.Licensed. The max count is the first
        /// positive one met in name-then-version order, and every key seen gets an entry even if
        /// nothing was summed. Example: Solver 2.1 licensed with quantity 5 and max 0, then Solver
        /// 2.1 licensed with quantity 3 and max 10, give (8, 10); an unlicensed Solver 3.0 with max
        /// 4 gives (0, 4).
        /// </summary>
        private Dictionary<string, StackableQuantity> UpdateLicensedQtyDictionary(IEnumerable<FeatureInventory> featureList)
        {
            Dictionary<string, StackableQuantity> licensedQtyDictionary = new Dictionary<string, StackableQuantity>();
            StackableQuantity dictItem;
            int newLicensedQty;
            int newMaxCount;
            foreach (FeatureInventory stackLicense in featureList.OrderBy(f => f.FeatureName).ThenBy(x => x.FeatureVersion))
            {
                string key = GenerateFeatureNameAndVersionKey(stackLicense);

                if (!licensedQtyDictionary.TryGetValue(key, out dictItem))
                {
                    dictItem = new StackableQuantity(0, stackLicense.MaxCount);
                    licensedQtyDictionary[key] = dictItem;
                    newLicensedQty = 0;
                    newMaxCount = 0;
                }
                // A new StackableQuantity is stored for each addition, so the dictItem read above
                // holds the running total up to the previous entry.
                if (stackLicense.LicensedQuantity.HasValue && stackLicense.Status.Equals(Resource.Licensed))
                {
                    newLicensedQty = dictItem.licensedQty + stackLicense.LicensedQuantity.Value;
                    newMaxCount = dictItem.maxCount > 0 ? dictItem.maxCount : stackLicense.MaxCount;
                    licensedQtyDictionary[key] = new StackableQuantity(newLicensedQty, newMaxCount);
                }
            }
            return licensedQtyDictionary;
        }

        /// <summary>
        /// Rebuilds only for status "0". If nothing is selected afterwards, it reselects first the
        /// feature named in the event args, otherwise the last remembered row, matching by feature
        /// name and version.
        /// </summary>
        public void LicensingManagerLicenseUpdated(object sender, LicenseUpdatedEventArgs eventArgs)
        {
            if (eventArgs.Status == "0")
            {
                LicenseInventories = GetLicenses();
                if (null == SelectedFeature && !String.IsNullOrWhiteSpace(eventArgs.FeatureName) && !String.IsNullOrWhiteSpace(eventArgs.FeatureVersion))
                {
                    SelectedFeature = LicenseInventories.FirstOrDefault(l => l.FeatureName.Equals(eventArgs.FeatureName) && l.Version.Equals(eventArgs.FeatureVersion));
                }
                else if (null == SelectedFeature && null != lastSelectedFeature)
                {
                    SelectedFeature = LicenseInventories.FirstOrDefault(l => l.FeatureName.Equals(lastSelectedFeature.FeatureName) && l.Version.Equals(lastSelectedFeature.Version));
                }
                // Flips the stored direction because LicenseInventoryOnSorting toggles when it is
                // given the same header again, so the two flips cancel and the previous order is
                // reapplied. Example: Product ascending is stored as descending here, and the sort
                // call turns it back to ascending. If nothing was sorted yet, the name is null and
                // the sort call returns early.
                PreviousSortDescription = new SortDescription(PreviousSortDescription.PropertyName, (PreviousSortDescription.Direction == ListSortDirection.Ascending) ? ListSortDirection.Descending : ListSortDirection.Ascending);
                LicenseInventoryOnSorting(PreviousSortDescription.PropertyName);
            }
        }
        /// <summary>
        /// Opens the modal deactivation dialog for the current SelectedFeature rather than the row
        /// passed to the command; the disabled look is applied first.
        /// </summary>
        private void OpenDeactivationDialog()
        {
            AdornSetter.ApplyDisabledLook();
            DeactivationDialog deactivationDialog = new DeactivationDialog(SelectedFeature);
            deactivationDialog.ShowDialog();
        }
        #endregion

        #region Public Method Region
        /// <summary>
        /// Remembers and clears the selection, then subscribes the rollback handler on each
        /// activation-related view model so they can ask for the selection back. productName must
        /// be non-null because ToString is called on it, and it is passed as the dialog's first
        /// argument.
        /// </summary>
        private void ActivateNewButtonClickHandler(object productName)
        {
            lastSelectedFeature = SelectedFeature;
            SelectedFeature = null;
            ActivationDialogViewModel.RollbackDataGridRowSelection += OnRollbackDataGridRowSelection;
            OnlineActivateDialogViewModel.RollbackDataGridRowSelection += OnRollbackDataGridRowSelection;
            OnlineActivateProductKeyListDialogViewModel.RollbackDataGridRowSelection += OnRollbackDataGridRowSelection;
            OfflineLicensingDialogViewModel.RollbackDataGridRowSelection += OnRollbackDataGridRowSelection;
            OpenActivationDialog(productName.ToString(), string.Empty, string.Empty, string.Empty, string.Empty, false, string.Empty);
            // Runs after the modal dialog closes. Both flags are lowered for the duration of the
            // refresh call and restored to true after it.
            onlineLicenseRequestRefresh = false;
            updateCache = false;
            RefreshLicenseInventoryHandler(null);
            updateCache = true;
            onlineLicenseRequestRefresh = true;
        }

        /// <summary>
        /// Read from AppSettings on every access, which GetLicenses does once per feature; a
        /// missing or non-numeric value yields 0. Example: a value of "30" flags features with at
        /// most 30 days left.
        /// </summary>
        public int ExpiringSoonFlagDay => Int32.TryParse(AppSettings.GetStringValue("ExpiringSoonFlagDay", string.Empty), out int expiringSoonDay) ? expiringSoonDay : 0; // If empty or null from db, than flag will turned off.        

        #endregion
        #region Private Methods

        /// <summary>
        /// Maps list items to feature rows with only translated type, status and expiry. Grace,
        /// quantity, stackable and bundle fields keep their defaults, and unlike GetLicenses an
        /// "Unlicensed" status gets no N/A substitution.
        /// </summary>
        private ObservableCollection<FeatureInventory> GetFeatureInventories(List<LicenseListItem> lics)
        {
            return new ObservableCollection<FeatureInventory>(from lic in lics.AsEnumerable()
                                                              let index = 0
                                                              select new FeatureInventory()
                                                              {
                                                                  FeatureName = lic.FeatureName,
                                                                  FeatureVersion = lic.FeatureVersion,
                                                                  FeatureDescription = lic.FeatureDescription,
                                                                  LicenseType = TranslationSource.Instance[lic.LicenseType],
                                                                  Status = TranslationSource.Instance[lic.Status],
                                                                  ExpiresOn = TranslationSource.Instance[UiHelper.FormatActionDate(lic.Expires, true)],
                                                                  ActivationId = lic.ActivationId
                                                              });
        }

        /// <summary>
        /// Builds the action menu for one row: five actions in this order, namely activate,
        /// deactivate, start grace period, view grace details and view history. Each command gets
        /// its parameter from the binding, and the handlers cast it to LicenseInventory.
        /// </summary>
        private List<LicenseAction> GetLicenseActions(int graceStatus, bool graceDetailStatus, List<LicenseDetails> licenseDetails)
        {
            var actions = new List<LicenseAction>
            {
                new LicenseAction
                {
                    ActionId = ActionType.ActivateNew.ToString(),
                    ActionName = Resource.SAM_ActionsListForActivate,
                    Visibility = Visibility.Visible,
                    IsEnabled = true,
                    ToolTip=Resource.SAM_ToolTipForActivateWhenEnabled,
                    Command = new BaseCommand(OnActivateNew)
                },
            };
            // Deactivate is enabled only when some active license of this base product has a
            // translated type equal to the commerce or tech resource text. Otherwise it stays
            // visible but disabled, with the disabled tooltip.
            var offlineOrCommercial = licenseDetails.Any(lcs => lcs.ActiveLicenses.Any(actv => (TranslationSource.Instance[actv.LicenseType] == Resource.commerce) || (TranslationSource.Instance[actv.LicenseType] == Resource.tech)));
            actions.Add(new LicenseAction
            {
                ActionId = ActionType.Deactivate.ToString(),
                ActionName = Resource.SAM_ActionsListForDeactivate,
                Visibility = Visibility.Visible,
                IsEnabled = offlineOrCommercial,
                ToolTip = offlineOrCommercial ? Resource.SAM_ToolTipForDeactiveWhenEnabled : Resource.SAM_ToolTipForDeactiveWhenDisabled,
                Command = new BaseCommand(OnDeactivate)
            });
            // graceStatus 0 hides this action, 1 shows it enabled, and 2 shows it disabled.
            actions.Add(new LicenseAction
            {
                ActionId = ActionType.StartGracePeriod.ToString(),
                ActionName = Resource.SAM_ActionsListForStartGracePeriod,
                Visibility = (0 == graceStatus) ? Visibility.Collapsed : Visibility.Visible,
                IsEnabled = 1 == graceStatus,
                ToolTip = (1 == graceStatus) ? Resource.SAM_ToolTipForGraceWhenEnabled : Resource.SAM_ToolTipForGraceWhenDisabled,
                Command = new BaseCommand(OnStartGraceLicense)
            });
            // Shown for grace states 1 and 2, and enabled only when a matching grace detail
            // exists; without one the tooltip is empty.
            actions.Add(new LicenseAction
            {
                ActionId = ActionType.ViewGraceDetails.ToString(),
                ActionName = Resource.SAM_ActionsListForViewGraceDetails,
                Visibility = (graceStatus == 1 || graceStatus == 2) ? Visibility.Visible : Visibility.Collapsed,
                IsEnabled = (1 == graceStatus || graceStatus == 2) && graceDetailStatus,
                ToolTip = graceDetailStatus ? Resource.SAM_ToolTipForGraceViewDetailsWhenEnabled : string.Empty,
                Command = new BaseCommand(OnViewGraceDetails)
            });
            actions.Add(new LicenseAction
            {
                ActionId = ActionType.ViewHistory.ToString(),
                ActionName = Resource.SAM_ActionsListForViewHistory,
                Visibility = Visibility.Visible,
                IsEnabled = true,
                ToolTip=Resource.SAM_ToolTipForHistoryWhenEnabled,
                Command = new BaseCommand(OnViewHistory)
            });
            return actions;
        }
        /// <summary>
        /// Called with a header name. The header of the last sort toggles its direction; any other
        /// header, or the first sort, starts ascending. Rows are rebuilt as copies into a new
        /// collection, the previous selection is restored and the header arrows are updated.
        /// </summary>
        private void LicenseInventoryOnSorting(object sender)
        {
            // Convert.ToString turns null into an empty string, so a null parameter returns here,
            // as does an empty grid.
            if (string.IsNullOrWhiteSpace(Convert.ToString(sender)) || !LicenseInventories.Any())
            {
                return;
            }
            if (PreviousSortDescription.PropertyName != null)
            {
                if (PreviousSortDescription.PropertyName.Equals(sender.ToString()))
                {
                    CurrentSortDescription = new SortDescription(sender.ToString(), (PreviousSortDescription.Direction == ListSortDirection.Ascending) ? ListSortDirection.Descending : ListSortDirection.Ascending);
                }
                else
                {
                    CurrentSortDescription = new SortDescription(sender.ToString(), ListSortDirection.Ascending);
                }
            }
            else
            {
                CurrentSortDescription = new SortDescription(sender.ToString(), ListSortDirection.Ascending);
            }

            List<LicenseInventory> sortLicenseInventories;
            // The parameter is compared with localized resource strings, so it must equal one of
            // them in the current language; any other value returns without changes. In descending
            // sorts only the primary key is reversed, and ties stay ascending through ThenBy.
            if (CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForFeatureName)
            {
                // Versions are ordered by VersionCompare instead of the default string comparer.
                sortLicenseInventories = CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending) ? LicenseInventories.OrderBy(l => l.FeatureName).ThenBy(l => l.Version, new VersionCompare()).ToList() :
                    LicenseInventories.OrderByDescending(l => l.FeatureName).ThenBy(l => l.Version, new VersionCompare()).ToList();
            }
            else if (CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForProduct)
            {
                sortLicenseInventories = CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending) ? LicenseInventories.OrderBy(l => l.Product).ToList() :
                    LicenseInventories.OrderByDescending(l => l.Product).ToList();
            }
            else if (CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForExpiringSoon)
            {
                sortLicenseInventories = CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending) ? LicenseInventories.OrderBy(l => l.ExpiringSoon).ToList() :
                    LicenseInventories.OrderByDescending(l => l.ExpiringSoon).ToList();
            }
            else if (CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForVersion)
            {
                sortLicenseInventories = CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending) ? LicenseInventories.OrderBy(l => l.Version, new VersionCompare()).ThenBy(l => l.FeatureName).ToList() :
                    LicenseInventories.OrderByDescending(l => l.Version, new VersionCompare()).ThenBy(l => l.FeatureName).ToList();
            }
            else if (CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForLicenseType)
            {
                sortLicenseInventories = CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending) ? LicenseInventories.OrderBy(l => l.LicenseType).ThenBy(l => l.FeatureName).ThenBy(l => l.Version, new VersionCompare()).ToList() :
                    LicenseInventories.OrderByDescending(l => l.LicenseType).ThenBy(l => l.FeatureName).ThenBy(l => l.Version, new VersionCompare()).ToList();
            }
            else if (CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForStatus)
            {
                sortLicenseInventories = CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending) ? LicenseInventories.OrderBy(l => l.Status).ThenBy(l => l.FeatureName).ThenBy(l => l.Version, new VersionCompare()).ToList() :
                    LicenseInventories.OrderByDescending(l => l.Status).ThenBy(l => l.FeatureName).ThenBy(l => l.Version, new VersionCompare()).ToList();
            }
            else if (CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForExpires)
            {
                // Expiry values are ordered by ExpiresCompare.
                sortLicenseInventories = CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending) ? LicenseInventories.OrderBy(l => l.Expires, new ExpiresCompare()).ThenBy(l => l.FeatureName).ThenBy(l => l.Version, new VersionCompare()).ToList() :
                    LicenseInventories.OrderByDescending(l => l.Expires, new ExpiresCompare()).ThenBy(l => l.FeatureName).ThenBy(l => l.Version, new VersionCompare()).ToList();
            }
            else
            {
                return;
            }
            // Each row is copied into a new LicenseInventory with the listed properties only, so a
            // property added to LicenseInventory must also be added here to keep its value after
            // sorting.
            LicenseInventories = new ObservableCollection<LicenseInventory>(
                sortLicenseInventories.Select((license, index) => new LicenseInventory
                {
                    Product = license.Product,
                    FeatureName = license.FeatureName,
                    Version = license.Version,
                    LicenseType = license.LicenseType,
                    Status = license.Status,
                    Expires = license.Expires,
                    LicenseActions = license.LicenseActions,
                    ActivationId = license.ActivationId,
                    FeatureInventories = license.FeatureInventories,
                    LicensedFeaturesString = license.LicensedFeaturesString,
                    ExpiringSoon = license.ExpiringSoon,
                    BaseProductName = license.BaseProductName
                }));
            // Stored only after a recognised header, so the next click on the same header toggles.
            PreviousSortDescription = CurrentSortDescription;
            // The copies are new objects, so the previous selection is found again by feature name
            // and version.
            if (null == SelectedFeature && null != lastSelectedFeature)
            {
                SelectedFeature = LicenseInventories.FirstOrDefault(l => l.FeatureName.Equals(lastSelectedFeature.FeatureName) && l.Version.Equals(lastSelectedFeature.Version));
            }
            // Update header formatting
            try
            {
                // Walks every DataGridColumnHeader under the main window. It sets the sort arrow
                // on the header whose content equals the sorted property name and clears it on all
                // others.
                foreach (System.Windows.Controls.Primitives.DataGridColumnHeader col in Utility.VisualTreeHelper.GetVisualChildCollection<System.Windows.Controls.Primitives.DataGridColumnHeader>(System.Windows.Application.Current.MainWindow))
                {
                    if (null != col.Column)
                    {
                        col.Column.SortDirection = (null != col.Content && col.Content.Equals(CurrentSortDescription.PropertyName)) ? CurrentSortDescription.Direction : (ListSortDirection?)null;
                    }
                }
            }
            catch (Exception)
            {
                // Exception handling, not important
                if (null != System.Windows.Application.Current)
                {
                    // Rethrown while an application is running; swallowed only when
                    // Application.Current is null.
                    throw;
                }
            }
        }

        /// <summary>
        /// Opens the activation dialog in base-product mode with the row's base product name,
        /// version and display name, leaving the feature arguments empty. The parameter must be a
        /// LicenseInventory, or the cast throws.
        /// </summary>
        private void OnActivateNew(object licenseInventory)
        {
            var licenseInventoryModel = (LicenseInventory)licenseInventory;
            string feature = string.Format("{0} {1}", licenseInventoryModel.FeatureName, licenseInventoryModel.Version);
            OpenActivationDialog(string.Empty, string.Empty, string.Empty, licenseInventoryModel.BaseProductName, licenseInventoryModel.BaseProductVersion, true, licenseInventoryModel.Product);
        }

        /// <summary>
        /// The parameter must be a LicenseInventory, though the dialog itself works on
        /// SelectedFeature. After the modal dialog closes, the same flag sequence as after
        /// activation surrounds the refresh call.
        /// </summary>
        private void OnDeactivate(object licenseInventory)
        {
            UiHelper.SetBusyState();
            LicenseInventory productToBeDeactivate = (LicenseInventory)licenseInventory;
            string feature = string.Format("{0} {1}", productToBeDeactivate.FeatureName, productToBeDeactivate.Version);
            OpenDeactivationDialog();
            onlineLicenseRequestRefresh = false;
            updateCache = false;
            RefreshLicenseInventoryHandler(null);
            updateCache = true;
            onlineLicenseRequestRefresh = true;
        }

        /// <summary>
        /// Hands the dialog a list copy of the current rows, so later replacement of
        /// LicenseInventories does not change the list it holds.
        /// </summary>
        private void ShowLicenseDetails(object sender)
        {
            UiHelper.SetBusyState();
            AdornSetter.ApplyDisabledLook();
            LicenseDetailsDialog licenseDetails = new LicenseDetailsDialog(LicenseInventories.ToList());
            licenseDetails.ShowDialog();
        }

        /// <summary>
        /// Restores the remembered row only when nothing is selected, so a selection made in the
        /// meantime is kept.
        /// </summary>
        private void OnRollbackDataGridRowSelection(object sender, EventArgs e)
        {
            if (null == SelectedFeature)
            {
                SelectedFeature = lastSelectedFeature;
            }
            OfflineLicensingDialogViewModel.RollbackDataGridRowSelection -= OnRollbackDataGridRowSelection;
            OnlineActivateDialogViewModel.RollbackDataGridRowSelection -= OnRollbackDataGridRowSelection;
        }

        /// <summary>
        /// Shows the grace list dialog for the row's features and base product. Once it closes,
        /// refreshes with both flags lowered and finally removes the disabled look.
        /// </summary>
        private void OnStartGraceLicense(object licenseInventory)
        {
            AdornSetter.ApplyDisabledLook();
            string baseProductName = ((LicenseInventory)licenseInventory).BaseProductName;
            GraceLicenseListDialog graceLicenseListDialog = new GraceLicenseListDialog(((LicenseInventory)licenseInventory).FeatureInventories, baseProductName);
            graceLicenseListDialog.ShowDialog();
            onlineLicenseRequestRefresh = false;
            updateCache = false;
            RefreshLicenseInventoryHandler(null);
            updateCache = true;
            onlineLicenseRequestRefresh = true;
            AdornSetter.RemoveDisabledLook();
        }
        /// <summary>
        /// A null parameter does nothing; otherwise it must be a LicenseInventory.
        /// </summary>
        private void OnViewHistory(object selectedProduct)
        {
            if (selectedProduct != null)
            {
                AdornSetter.ApplyDisabledLook();
                LicenseHistoryDialog licenseHistoryDialog = new LicenseHistoryDialog((LicenseInventory)selectedProduct);
                licenseHistoryDialog.ShowDialog();
            }
        }

        /// <summary>
        /// Opens the modal grace details dialog for the row; the parameter must be a
        /// LicenseInventory.
        /// </summary>
        private void OnViewGraceDetails(object selectedProduct)
        {
            AdornSetter.ApplyDisabledLook();
            GraceLicenseViewDetailsDialog graceLicenseViewDetailsDialog = new GraceLicenseViewDetailsDialog((LicenseInventory)selectedProduct);
            graceLicenseViewDetailsDialog.ShowDialog();
        }

        /// <summary>
        /// The disabled look is applied to the main window before each dialog opened here, and
        /// ShowDialog returns only when the dialog closes.
        /// </summary>
        private void OpenActivationDialog(string featureName, string featureVersion, string displayName, string baseProductName, string baseProductVersion, bool isBaseProductAction, string baseProductDisplayName)
        {
            AdornSetter.ApplyDisabledLook();
            ActivationDialog activationDialog = new ActivationDialog(featureName, featureVersion, displayName, baseProductName, baseProductVersion, isBaseProductAction, baseProductDisplayName);
            activationDialog.ShowDialog();
        }


        /// <summary>
        /// Acts only while isLaunched is true and the update view model has latest details. A
        /// download that is not Successful, or whose file no longer exists, is reset to Pending and
        /// cancelled before the modal update dialog opens.
        /// </summary>
        private void ShowUpdateNotificationDialogIfNeeded()
        {
            ProductUpdateViewDetails productUpdateViewDetails = updateInventory.LatestSMProductUpdateViewDetails;
            if (null != productUpdateViewDetails && isLaunched)
            {
                if (productUpdateViewDetails.DownloadStatus != DownloadStatus.Successful || !File.Exists(productUpdateViewDetails.DownloadLocation))
                {
                    productUpdateViewDetails.DownloadStatus = DownloadStatus.Pending;
                    DownloadWrapper.CancelDownload(new DownloadEventArgs
                    {
                        BaseProductName = productUpdateViewDetails.ProductName,
                        BaseProductVersion = productUpdateViewDetails.ProductVersion,
                        BaseProductDisplayName = productUpdateViewDetails.ProductDisplayName,
                        PackageCdnUrl = productUpdateViewDetails.PackageCdnUrl
                    });
                }
                // Cleared before the dialog opens, so the dialog is shown at most once per
                // instance.
                isLaunched = false;
                AdornSetter.ApplyDisabledLook();
                UpdateNotificationDialog notificationDialog = new UpdateNotificationDialog(productUpdateViewDetails);
                notificationDialog.ShowDialog();
            }
        }

        /// <summary>
        /// Timer callback that starts no refresh while the main window owns any window. Passing
        /// this as the sender makes it non-null, so the portal step in
        /// RefreshLicenseInventoryHandler runs.
        /// </summary>
        private void RefreshLicense(object sender, RefreshLicenseEventArgs e)
        {
            if (System.Windows.Application.Current.MainWindow.OwnedWindows.Count.Equals(0))
            {
                onlineLicenseRequestRefresh = true;
                this.RunRefreshInventoryHandlerInBackground(this);
            }
        }

        /// <summary>
        /// Runs RefreshLicenseInventoryHandler on a new BackgroundWorker thread for each call,
        /// passing the sender through unchanged, and logs the outcome when the worker completes.
        /// </summary>
        private void RunRefreshInventoryHandlerInBackground(object sender)
        {
            BackgroundWorker m_oWorker = new BackgroundWorker();
            m_oWorker.DoWork += (s, e) => { RefreshLicenseInventoryHandler(sender); };
            m_oWorker.RunWorkerCompleted += (s, e) =>
            {
                if (null != e.Error)
                {
                    LogWriter.Error("RunRefreshInventoryHandlerInBackground", "Background refresh failed with error", e.Error.Message, "RefreshLicenseInventoryHandler");
                }
                else
                {
                    LogWriter.Info("RunRefreshInventoryHandlerInBackground", "Background refresh completed successfully.", "Background refresh completed successfully", "RefreshLicenseInventoryHandler");
                }
            };

            LogWriter.Info("RunRefreshInventoryHandlerInBackground", "Starting background refresh", "Starting background refresh.");
            m_oWorker.RunWorkerAsync();
        }

        /// <summary>
        /// Sends an activation request carrying only the product key, with null feature name and
        /// version, and the proxy credentials when they are set. Returns false after logging on any
        /// exception, and true otherwise.
        /// </summary>
        private bool ActivateProduct(string productKey)
        {
            bool ImStillWorking = false;
            do
            {
                ImStillWorking = false;
                //make request using licensingManager
                try
                {
                    licensingManager.ActivateLicense(new ActivateRequest
                    {
                        ProductKey = productKey,
                        FeatureName = null,
                        FeatureVersion = null,
                        UserName = (UserProfile.ProxyCredential != null) ? UserProfile.ProxyCredential.UserName : string.Empty,
                        Password = (UserProfile.ProxyCredential != null) ? UserProfile.ProxyCredential.Password : null,
                    });
                }
                catch
                {
                    LogWriter.Info("OnlineActivateDialogViewModel.ActivateProduct", " Exception occurred on CLC call, response code {0} received for {1}. Key is invalid. Please obtain a valid product key and try again.", "Product Key Error", "ActivateLicense");
                    return false;
                }
            } while (ImStillWorking);
            return true;
        }

        /// <summary>
        /// Shows a notification dialog unless isProxyError is true; after ShowMessage returns, it
        /// removes and then re-applies the disabled look.
        /// </summary>
        private void HandleFinally(bool isProxyError, string dialogTitle, String dialogContent, UiHelper.DialogType dialogType, string clcResponseCode)
        {
            if (!isProxyError)
            {
                NotificationDialog notificationDialog = new NotificationDialog(dialogTitle, dialogContent, dialogType);
                notificationDialog.ShowMessage();
                AdornSetter.RemoveDisabledLook();
                AdornSetter.ApplyDisabledLook();
            }
        }

        /// <summary>
        /// Sends a deactivation request for the activation ID, with proxy credentials when set,
        /// after clearing the disabled look. Any exception is logged and reported as false.
        /// </summary>
        private bool DeactivateOnline(string ActivationId)
        {
            UiHelper.SetBusyState();
            AdornSetter.RemoveDisabledLook();
            try
            {
                licensingManager.DeactivateLicense(new DeactivateRequest
                {
                    ActivationId = ActivationId,
                    UserName = (UserProfile.ProxyCredential != null) ? UserProfile.ProxyCredential.UserName : string.Empty,
                    Password = (UserProfile.ProxyCredential != null) ? UserProfile.ProxyCredential.Password : null,
                });
            }
            catch
            {
                LogWriter.Info("OnlineDeactivateDialogViewModel.DeactivateOnline", "Exception occurred on CLC call, response code {0} received for {1}.", "Error in Deactivating Product Online", "DeactivateLicense");
                return false;
            }
            return true;
        }
        /// <summary>
        /// Uses a separate LicensingManager instance. Returns an empty string on failure, which is
        /// then passed on to the notification fetch.
        /// </summary>
        private string GetSystemId()
        {
            try
            {
                return new LicensingManager().GetSystemId().SystemId;
            }
            catch (Exception exception)
            {
                LogWriter.Error("FooterViewModel.GetSystemId", "Exception occurred on CLC call, response code {0} received for {1}.", exception.Message, "GetSystemId");
                return string.Empty;
            }
        }

        /// <summary>
        /// For a non-null sender, fetches portal notifications for this system. When
        /// onlineLicenseRequestRefresh is true, it applies the license notifications of the first
        /// product that has any, reports the outcome, rebuilds the grid through
        /// LicensingManagerLicenseUpdated and raises the MachineTag event. "ManualRefresh" also
        /// sets the busy state. Any exception is logged and the disabled look removed.
        /// </summary>
        private void RefreshLicenseInventoryHandler(object sender)
        {
            try
            {
                // Compares with the string "ManualRefresh" through object.Equals, so any other
                // sender skips the busy state.
                if (sender != null && sender.Equals("ManualRefresh"))
                {
                    UiHelper.SetBusyState();
                }
                string title = string.Empty;
                string content = string.Empty;
                var dialogType = UiHelper.DialogType.Info;
                string Ballonmsg = string.Empty;
                if (sender != null)//interesting, cause if was null we wont check license portal at all....
                {
                    string systemGuid = GetSystemId();

                    List<Ui.ExternalInterface.Updates.Models.Product> pNotification = null;
                    bool isONLactivationSuccess = false;
                    bool isONLDectivationSuccess = false;
                    // Fetch product notifications online
                    updateInventory.FetchProductNotificationOnline(systemGuid, out pNotification);

                    // The fetch above runs whenever sender is non-null; this flag only gates
                    // processing and the rebuild.
                    if (onlineLicenseRequestRefresh)
                    {
                        if (null != pNotification && pNotification.Any())
                        {
                            // Only the first product with a non-empty notification list is
                            // processed.
                            Ui.ExternalInterface.Updates.Models.Product p = pNotification.FirstOrDefault(x => null != x.LicenseNotifications && x.LicenseNotifications.Count > 0);
                            if (null != p)
                            {
                                int licensesRequested = 0;
                                int activationCompleted = 0;
                                int deactivationCompleted = 0;
                                int deactivationFailed = 0;
                                int activationFailed = 0;
                                // Entries with action "Deactivation" need an activation ID, and
                                // all others count as activations needing a product key; entries
                                // without one are skipped and not counted. Example: a deactivation
                                // with an ID that succeeds, an activation whose key fails and an
                                // activation with an empty key log 2 requested, 1 de-activated and
                                // 1 failed to activate.
                                foreach (Ui.ExternalInterface.Updates.Models.Notifications n in p.LicenseNotifications)
                                {
                                    if (n.Action == "Deactivation")
                                    {
                                        if (null != n.ActivationId && n.ActivationId != string.Empty)
                                        {
                                            licensesRequested++;

                                            if (DeactivateOnline(n.ActivationId))
                                            {
                                                isONLDectivationSuccess = true;
                                                deactivationCompleted++;
                                            }
                                            else
                                            {
                                                deactivationFailed++;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        if (null != n.ProductKey && n.ProductKey != string.Empty)
                                        {
                                            licensesRequested++;
                                            if (ActivateProduct(n.ProductKey))
                                            {
                                                isONLactivationSuccess = true;
                                                activationCompleted++;
                                            }
                                            else
                                            {
                                                activationFailed++;
                                            }
                                        }
                                    }
                                }
                                LogWriter.Info("ViewModel.RefreshLicenseInventoryHandler", string.Format("No. of licenses requested:{0}, activated: {1}, de-activated: {2}, failed to activate: {3}, failed to de-activate: {4}.", licensesRequested, activationCompleted, deactivationCompleted, activationFailed, deactivationFailed));
                                // The message depends on which kinds succeeded; when both succeed,
                                // the activation title and text are used. With no success at all,
                                // no balloon or dialog is shown.
                                if (isONLactivationSuccess && isONLDectivationSuccess)
                                {
                                    Ballonmsg = "License Activation/De-Activation has been completed,Please check License Tab for more details.";
                                    title = Resource.SAM_WindowTitleForActivateSuccessfulNotification;
                                    content = string.Format(Resource.SAM_MultipleActivationSuccessfulMessage);
                                }
                                else if (isONLactivationSuccess && !isONLDectivationSuccess)
                                {
                                    Ballonmsg = "License Activation has been completed,Please check License Tab for more details.";
                                    title = Resource.SAM_WindowTitleForActivateSuccessfulNotification;
                                    content = string.Format(Resource.SAM_MultipleActivationSuccessfulMessage);
                                }
                                else if (!isONLactivationSuccess && isONLDectivationSuccess)
                                {
                                    Ballonmsg = "License De-Activation has been completed,Please check License Tab for more details.";
                                    title = Resource.SAM_WindowTitleForDeactivateSuccessfulNotification;
                                    content = "Products has been successfully de-activated";
                                }
                                if (isONLactivationSuccess || isONLDectivationSuccess)
                                {
                                    // Tray balloon first, then an info dialog with the chosen
                                    // title and content.
                                    _notificationService.Notify("Software Manager", Ballonmsg, 3000, ToolTipIcon.Info);
                                    NotificationDialog notificationDialog = new NotificationDialog(title, content, dialogType);
                                    notificationDialog.ShowMessage();
                                }
                                AdornSetter.RemoveDisabledLook();
                            }
                        }

                        // Status "0" with null feature name and version makes
                        // LicensingManagerLicenseUpdated rebuild the rows, reapply the sort and,
                        // if nothing is selected, restore the last remembered row.
                        LicensingManagerLicenseUpdated(sender, new LicenseUpdatedEventArgs(null, null, "0"));
                        SwmEventPublisher<object>.RaiseEvent(MachineTag, this, new SwmEventArgs<object>("LicenseInventoryRefresh"));
                    }
                }
            }
            catch (Exception errException)
            {
                // Failures anywhere in the pass end here, including those from the rebuild.
                LogWriter.Error("LicenseInventoryRefresh", "Exception occurred on CLC call, response code {0} received for {1}.", errException.Message, "LicenseInventoryRefresh");
                AdornSetter.RemoveDisabledLook();
            }
        }

        /// <summary>
        /// Asks only for the current option and takes the first. Returns null both when none exists
        /// and on failure, and the constructor treats null as online licensing disabled.
        /// </summary>
        private ConnectionOption GetCurrentLicensingConnectionOption()
        {
            try
            {
                return licensingManager.GetOnlineLicensingOptions(new GetConnectionOptionRequest() { IsCurrent = true }).FirstOrDefault();
            }
            catch (Exception errException)
            {
                LogWriter.Error("LicenseInventoryViewModel.IsOnlineLicensingEnabled", "Exception occurred on CLC call, response code {0} received for {1}.", errException.Message, "GetOnlineLicensingOptions");
                return null;
            }
        }

        /// <summary>
        /// Fills the resource format with the two counts formatted as N0; e.g. 1234 and 5000 become
        /// "1,234" and "5,000" under en-US.
        /// </summary>
        private string GetUsedAndLicensedQuantity(int usedQuantity, int licensedQty)
        {
            return string.Format(Resource.SAM_Activation_UsedConnectedCountAndLicensedCount, GetCultureFormattedString(usedQuantity), GetCultureFormattedString(licensedQty));
        }

        /// <summary>
        /// N0 gives group separators and no decimal places in currentCulture.
        /// </summary>
        private string GetCultureFormattedString(int number)
        {
            return number.ToString("N0", currentCulture);
        }
        #endregion
    }
}
