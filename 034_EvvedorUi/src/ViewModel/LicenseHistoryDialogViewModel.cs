/*
 * View model for a dialog that lists license history rows in a filterable, sortable grid and can
 * export the visible rows to CSV. At construction it reads history records through
 * LicensingManager, collapses records sharing product, action, time and license type into one row
 * with a feature list, then loads the license inventory used to build the product filter list.
 * Filtering and sorting both act on LicenseHistoriesView, the default view of the current
 * LicenseHistories collection. Sorting replaces that collection, so the view is fetched again and
 * the filter re-attached each time. Closing the window nulls the commands and collections.
 */
using TimerServiceControl;
using Microsoft.Win32;
using Evvedor.Ui.Model;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.View;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Utility;
using LicenseHistory = Evvedor.Ui.Model.LicenseHistory;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// The View Model class for LicenseHistoryDialog.xaml
    /// </summary>
    public class LicenseHistoryDialogViewModel: ViewModelBase
    {
        /// <summary>
        /// Backing store for LicenseHistories; SetFilterOptions reads this field directly, so it
        /// must be filled before filter options are built.
        /// </summary>
        private ObservableCollection<LicenseHistory> licenseHistories = new ObservableCollection<LicenseHistory>();
        private ObservableCollection<LicenseInventory> licenseInventories = new ObservableCollection<LicenseInventory>();
        private readonly LicensingManager licensingManager;
        /// <summary>
        /// Holds either the "All" resource text or an inventory Product display name, never a
        /// BaseProductName; the filter maps it back through LicenseInventories.
        /// </summary>
        private string selectedFilterOption;

        public LicenseHistoryDialogViewModel(LicenseInventory selectedFeature)
        {
            UiHelper.SetBusyState();

            this.InitializeBaseCommand();

            this.licensingManager = new LicensingManager();

            // Order matters: SetFilterOptions reads the loaded histories, and the view must exist
            // before SelectedFilterOption is assigned because its setter calls Refresh on it.
            this.LicenseHistories = this.GetLicenseHistory();

            this.SetFilterOptions();
            this.LicenseHistoriesView = CollectionViewSource.GetDefaultView(LicenseHistories);
            this.SetLicenseHistoryFilter();

            // string.Format turns a null Product into an empty string, which the filter treats
            // like "All".
            this.SelectedFilterOption = selectedFeature == null ? 
                                           Evvedor.Ui.Properties.Resource.SAM_FilterOption_All : 
                                           string.Format("{0}", selectedFeature.Product);

            
            // Sort keys are grid header texts from resources, not property names. Seeding
            // Ascending here makes the following OnSorting call toggle to Descending, so the grid
            // opens newest first.
            this.PreviousSortDescription = new SortDescription
            {
                PropertyName = Resource.SAM_DataGridHeader_DateTime,
                Direction = System.ComponentModel.ListSortDirection.Ascending
            };

            this.OnSorting(Resource.SAM_DataGridHeader_DateTime);
        }

        /// <summary>
        /// Must be assigned before the cancel command runs, because CancelLicenseHistoryDialogBox
        /// invokes it without a null check.
        /// </summary>
        public Action CancelDialogBox { get; set; }

        /// <summary>
        /// Gets the CancelHistoryDialogCommand
        /// </summary>
        public ICommand CancelHistoryDialogCommand { get; private set; }

        public SortDescription CurrentSortDescription { get; set; }

        public ICommand ExportLicenseHistoryCommand { get; private set; }

        public ICommand WindowClosing { get; set; }

        /// <summary>
        /// Gets or sets the filter options.
        /// </summary>
        public List<string> FilterOptions { get; set; }

        /// <summary>
        /// Gets or sets the license histories.
        /// </summary>
        public ObservableCollection<LicenseHistory> LicenseHistories
        {
            get => this.licenseHistories;

            set
            {
                this.licenseHistories = value;
                this.OnPropertyChanged("LicenseHistories");
            }
        }

        public ObservableCollection<LicenseInventory> LicenseInventories
        {
            get
            {
                return this.licenseInventories;
            }

            set
            {
                this.licenseInventories = value;
                this.OnPropertyChanged(nameof(this.LicenseInventories));
            }
        }

        public ICollectionView LicenseHistoriesView { get; private set; }

        /// <summary>
        /// Gets or sets the LicenseInventoryOnSortingCommand
        /// </summary>
        public ICommand LicenseInventoryOnSortingCommand { get; private set; }

        /// <summary>
        /// Last applied sort. OnSorting compares the clicked header with it to decide whether to
        /// flip direction, and only updates it when a sort is actually applied.
        /// </summary>
        public SortDescription PreviousSortDescription { get; set; }



        /// <summary>
        /// Setting this re-runs the filter through Refresh, so LicenseHistoriesView must not be
        /// null when it is assigned.
        /// </summary>
        public string SelectedFilterOption
        {
            get => this.selectedFilterOption;

            set
            {
                this.selectedFilterOption = value;
                this.LicenseHistoriesView.Refresh();
                this.OnPropertyChanged("SelectedFilterOption");
            }
        }

        /// <summary>
        /// Attaches the predicate to the current view only; OnSorting calls this again after it
        /// replaces the view.
        /// </summary>
        public void SetLicenseHistoryFilter()
        {
            this.LicenseHistoriesView.Filter = item =>
            {
                // An empty selection or the "All" text lets every row through.
                if (string.IsNullOrEmpty(this.SelectedFilterOption) ||
                    this.selectedFilterOption.Equals(Evvedor.Ui.Properties.Resource.SAM_FilterOption_All))
                {
                    return true;
                }

                var filteredLicense = item as LicenseHistory;

                // The selected display name is mapped to a BaseProductName via the inventory, and
                // the row's BaseProductName must equal it. If no inventory entry matches,
                // FirstOrDefault yields null and no row passes.
                return filteredLicense != null &&
                       string.Format("{0}", filteredLicense.BaseProductName) == this.LicenseInventories
                           .Where(x => x.Product == this.selectedFilterOption).Select(x => x.BaseProductName)
                           .FirstOrDefault();
            };
        }

        /// <summary>
        /// Closes the dialog first, then clears the disabled overlay and runs any refresh the timer
        /// service deferred.
        /// </summary>
        private void CancelLicenseHistoryDialogBox(object sender)
        {
            this.CancelDialogBox();
            AdornSetter.RemoveDisabledLook();
            TimerService.ExecutePendingRefresh();
        }

        /// <summary>
        /// Does nothing when there is no history. Otherwise it exports only rows that pass the
        /// current filter, in current sort order, because it iterates the view rather than the
        /// collection.
        /// </summary>
        private void ExportLicenseHistory(object sender)
        {
            if (this.LicenseHistories.Any())
            {
                var csv = new CsvExport();
                foreach (LicenseHistory item in LicenseHistoriesView.Cast<LicenseHistory>())
                {
                    string features = "";
                    foreach (Feature feature in item.Features)
                    {
                        // Drops the first character of each stored name. For example, "- Alpha  2"
                        // becomes " Alpha  2", followed by a space, the Version value and a comma.
                        features += feature.Name.Substring(1, feature.Name.Length - 1) + " " + feature.Version + ",";
                    }
                    // Each row built by GetLicenseHistory has at least one feature, so there is
                    // always a trailing comma to strip here.
                    features = features.Remove(features.Length-1);

                    csv.AddRow();
                    // The date column header carries the local standard time zone name, because
                    // exported times are not converted.
                    csv[$"{Resource.SAM_DataGridHeader_DateTime}({TimeZone.CurrentTimeZone.StandardName})"] = item.FormattedActionDateTime;
                    csv[Resource.SAM_DataGridHeader_Action] = item.Action;
                    csv[Resource.SAM_DataGridHeaderForProduct] = item.BaseProductDisplayName;
                    csv[Resource.SAM_DataGridHeaderForFeatures] = features;
                    csv[Resource.SAM_DataGridHeaderForLicenseType] = item.LicenseType;
                }

                // Gives names like LicenseHistory_<yyMMddHHmmss>.csv. A product filter adds its
                // display name before the timestamp, and FormatFileName then adjusts the result.
                string timestamp = DateTime.Now.ToString("yyMMddHHmmss");
                string filename = this.selectedFilterOption.Equals(Resource.SAM_FilterOption_All)
                                       ? $"LicenseHistory_{timestamp}.csv"
                                       : $"LicenseHistory_{this.selectedFilterOption}_{timestamp}.csv";

                // The overlay stays applied while the modal save dialog is open and is removed
                // whether or not the user saves.
                AdornSetter.ApplyDisabledLook();
                var fileDialog = new SaveFileDialog
                {
                    Filter = "CSV (Comma delimited) (*.csv)|*.csv",
                    FileName = CsvExport.FormatFileName(filename),
                    DefaultExt = ".csv",
                };

                var result = fileDialog.ShowDialog();
                // ShowDialog returns a nullable bool; only an explicit true writes the file.
                if (result == true)
                {
                    csv.ExportToFile(fileDialog.FileName, fileDialog.DefaultExt);
                }

                AdornSetter.RemoveDisabledLook();

            }
        }

        /// <summary>
        /// Builds one grid row per group of raw records. If an exception occurs, it logs it, shows
        /// an error dialog, and returns whatever rows were added before the failure, which is none
        /// if the read itself failed.
        /// </summary>
        private ObservableCollection<LicenseHistory> GetLicenseHistory()
        {
            var licenses = new ObservableCollection<LicenseHistory>();

            try
            {
                IEnumerable<Evvedor.Common.Dto.Services.DataContracts.LicenseHistory> licenseHistories = this.licensingManager.ReadLicenseHistory();
                // ToList forces the Select, whose lambda copies ProductName into BaseProductName
                // for records whose BaseProductName is exactly an empty string.
                licenseHistories.Where(w => w.BaseProductName == "").Select(w => w.BaseProductName = w.ProductName).ToList();

                foreach (var hist in licenseHistories)
                {
                    // The date/time is formatted and translated before grouping, so the grouping
                    // key and the displayed value are the same string.
                    hist.ActionDateTime = TranslationSource.Instance[UiHelper.FormatActionDateTime(hist.ActionDateTime)];
                }
                // Records matching on product, action, time and license type become one row. For
                // example, three records for one product installed at the same moment with
                // features A, B and C give one row listing three features.
                var licensesHistoryGroupped = licenseHistories.GroupBy(
                    lics => new
                    {
                        lics.BaseProductName,
                        lics.Action,
                        lics.ActionDateTime,
                        lics.LicenseType
                    });

                if (licensesHistoryGroupped != null)
                {
                    if (licensesHistoryGroupped.Any())
                    {
                        foreach (var license in licensesHistoryGroupped)
                        {
                            var licenseHist = new LicenseHistory();
                            var licenseFeature = license.Select((hist, index) =>
                                                        new Evvedor.Common.Dto.Services.DataContracts.Feature
                                                        {
                                                            Name = "- " + hist.FeatureName + "  " + hist.FeatureVersion
                                                        }).ToList();

                            var licHist = license.FirstOrDefault();

                            licenseHist.FormattedActionDateTime = licHist.ActionDateTime;

                            licenseHist.Action = TranslationSource.Instance[licHist.Action];
                            // Unlike the empty-string fill above, this fallback also covers a null
                            // BaseProductName.
                            licenseHist.BaseProductName = !string.IsNullOrEmpty(licHist.BaseProductName)
                                                              ? licHist.BaseProductName
                                                              : licHist.ProductName;

                            // Falls back only when the display name is exactly empty; null is
                            // kept.
                            licenseHist.BaseProductDisplayName = licHist.BaseProductDisplayName != string.Empty
                                                                     ? licHist.BaseProductDisplayName
                                                                     : licHist.ProductName;

                            licenseHist.LicenseType = TranslationSource.Instance[licHist.LicenseType];
                            licenseHist.Features = new ObservableCollection<Feature>(licenseFeature);
                            // A row counts as a bundle when its group held more than one feature
                            // record.
                            licenseHist.IsBundleLicense = licenseFeature.Count > 1;

                            licenses.Add(licenseHist);

                        }
                    }
                }


            }
            catch(Exception ex)
            {
                LogWriter.Info(
                   "LicenseHistoryDialogViewModel.GetLicenseHistory",
                   "Exception occurred on CLC call, response code {0} received for {1}.",
                   ex.Message,
                   "ReadLicenseHistory");

                this.licenseHistories = new ObservableCollection<LicenseHistory>();
                var objUserNotification = new NotificationDialog(
                    Resource.SAM_WindowTitleForGenericError,
                    UserNotification.GetNotification(ex.Message, false),
                    UiHelper.DialogType.Error);
                objUserNotification.ShowMessage();
            }

            return new ObservableCollection<LicenseHistory>(licenses);
        }

        /// <summary>
        /// Wires the grid and window events to private handlers. The sort command receives the
        /// clicked header text as its parameter.
        /// </summary>
        private void InitializeBaseCommand()
        {
            this.CancelHistoryDialogCommand = new BaseCommand(this.CancelLicenseHistoryDialogBox);
            this.ExportLicenseHistoryCommand = new BaseCommand(this.ExportLicenseHistory);
            this.LicenseInventoryOnSortingCommand = new BaseCommand(this.OnSorting);
            this.WindowClosing = new BaseCommand(this.WindowClosingEvent);
        }

        private void OnSorting(object eventArgs)
        {
            // Ignores a blank header or an empty list; unknown headers also return below without
            // changing any state.
            if (string.IsNullOrWhiteSpace(Convert.ToString(eventArgs)) ||
                    !this.LicenseHistories.Any())
            {
                return;
            }

            // Clicking the same header again flips the direction. A different header starts
            // Ascending.
            if (this.PreviousSortDescription.PropertyName != null && this.PreviousSortDescription.PropertyName.Equals(eventArgs.ToString()))
            {
                this.CurrentSortDescription = new SortDescription(eventArgs.ToString(),
                     this.PreviousSortDescription.Direction == ListSortDirection.Ascending
                     ? ListSortDirection.Descending
                     : ListSortDirection.Ascending);
            }
            else
            {
                this.CurrentSortDescription = new SortDescription(eventArgs.ToString(), ListSortDirection.Ascending);
            }

            List<LicenseHistory> sortedLicenseHistories;
            // Each column has fixed tie-breakers. For example, an Action sort falls back to
            // product, then to the newest date/time first.
            if (this.CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeader_DateTime)
            {
                sortedLicenseHistories = (this.CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending)
                                              ? this.LicenseHistories.OrderBy(l => l.FormattedActionDateTime)
                                              : this.LicenseHistories.OrderByDescending(l => Convert.ToDateTime(l.FormattedActionDateTime)))
                                                .ThenBy(l => l.Product)
                                                .ThenBy(l => l.Action).ToList();
            }
            else if (this.CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeader_Action)
            {
                sortedLicenseHistories = (this.CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending)
                                              ? this.LicenseHistories.OrderBy(l => l.Action)
                                              : this.LicenseHistories.OrderByDescending(l => l.Action))
                                              .ThenBy(l => l.Product)
                                              .ThenByDescending(l => l.FormattedActionDateTime).ToList();
            }
            else if (this.CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForProduct)
            {
                sortedLicenseHistories = (this.CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending)
                                              ? this.LicenseHistories.OrderBy(l => l.BaseProductDisplayName)
                                              : this.LicenseHistories.OrderByDescending(l => l.BaseProductDisplayName))
                                              .ThenByDescending(l => l.FormattedActionDateTime).ToList();
            }
            else if (this.CurrentSortDescription.PropertyName == Resource.SAM_DataGridHeaderForLicenseType)
            {
                sortedLicenseHistories = (this.CurrentSortDescription.Direction.Equals(ListSortDirection.Ascending)
                                              ? this.LicenseHistories.OrderBy(l => l.LicenseType)
                                              : this.LicenseHistories.OrderByDescending(l => l.LicenseType))
                                               .ThenBy(l => l.Product)
                                               .ThenByDescending(l => l.FormattedActionDateTime).ToList();
            }
            else
            {
                return;
            }

            // Sorting builds a new collection, so a new default view is fetched and the filter
            // re-attached. Without this, the old filter would stay on the discarded view.
            this.LicenseHistories = new ObservableCollection<LicenseHistory>(sortedLicenseHistories);
            this.PreviousSortDescription = this.CurrentSortDescription;
            this.LicenseHistoriesView = CollectionViewSource.GetDefaultView(LicenseHistories);
            this.SetLicenseHistoryFilter();
            this.LicenseHistoriesView.Refresh();

            try
            {
                // Assumes the history dialog is the main window's first owned window, and updates
                // the header arrows directly so only the sorted column shows a direction.
                var dialog = (LicenseHistoryDialog)Application.Current.MainWindow.OwnedWindows[0];

                if (dialog != null)
                {
                    foreach (var ch in dialog.LicenseHistoryDataGrid.GetVisualChildCollection<DataGridColumnHeader>())
                    {
                        if (ch.Column != null)
                        {
                            ch.Column.SortDirection =
                                (ch.Content != null && ch.Content.Equals(this.CurrentSortDescription.PropertyName))
                                    ? this.CurrentSortDescription.Direction
                                    : (ListSortDirection?)null;
                        }
                    }
                }
            }
            catch (Exception)
            {
               // When Application.Current is null, the arrow update is skipped silently. Failures
               // while an application exists are rethrown.
               if (Application.Current != null)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// The list starts with "All" and adds inventory display names whose base product appears
        /// in the history, in inventory order. It also loads LicenseInventories, which the filter
        /// predicate depends on.
        /// </summary>
        private void SetFilterOptions()
        {
            this.FilterOptions = new List<string> { Evvedor.Ui.Properties.Resource.SAM_FilterOption_All };

            var filterOptions = this.licenseHistories.Select(h => h.BaseProductName).Distinct().OrderBy(p => p)
                .ToList();

            this.LicenseInventories = this.getLicenseInventories();

            foreach (var filter in filterOptions)
            {
                var prod = LicenseInventories
                                    .Where(lic => lic.BaseProductName == filter)
                                    .Select(lic => $"{lic.Product}".ToString());
                this.FilterOptions.AddRange(prod);
            }

        }
        /// <summary>
        /// Produces one inventory entry per base product, taken from the first license in each
        /// group and sorted by BaseProductName. On error it logs, shows a notification, and returns
        /// what was collected.
        /// </summary>
        public ObservableCollection<LicenseInventory> getLicenseInventories()
        {
            var licenses = new ObservableCollection<LicenseInventory>();

            try
            {
                IEnumerable<LicenseListItem> allLicenses = this.licensingManager.GetAllLicenses();
                // Licenses with no base product are grouped under their own ProductName.
                allLicenses.Where(w => w.BaseProductName == string.Empty || w.BaseProductName == null)
                                  .Select(w => w.BaseProductName = w.ProductName).ToList();

                var licensesGroupped = allLicenses.GroupBy(lics => lics.BaseProductName);

                if (licensesGroupped != null)
                {
                    if (licensesGroupped.Any())
                    {
                        foreach (var license in licensesGroupped)
                        {
                            var licenseItem = new LicenseInventory();

                            var licListItem = license.FirstOrDefault();

                            // Shows BaseProductDisplayName when it is present, otherwise
                            // ProductName.
                            licenseItem.Product = string.IsNullOrWhiteSpace(licListItem.BaseProductDisplayName)
                                          ? licListItem.ProductName
                                          : licListItem.BaseProductDisplayName;
                            licenseItem.BaseProductName = licListItem.BaseProductName;

                            
                            licenses.Add(licenseItem);
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                LogWriter.Info(
                                    "LicenseInventoryViewModel.GetLicenses ",
                                    "Exception occurred on CLC call, response code {0} received for {1}.",
                                    ex.Message,
                                    "GetAllLicenses");

                this.licenseInventories = new ObservableCollection<LicenseInventory>();
                var objUserNotification = new NotificationDialog(
                        Resource.SAM_WindowTitleForGenericError,
                        UserNotification.GetNotification(ex.Message, false),
                        UiHelper.DialogType.Error);
                objUserNotification.ShowMessage();
                
            }

            return new ObservableCollection<LicenseInventory>(licenses.OrderBy(x => x.BaseProductName));
        }

        /// <summary>
        /// Releases the commands, the history collection and the view. After this, the
        /// SelectedFilterOption setter and OnSorting would dereference null, so these members are
        /// not usable once the window is closing.
        /// </summary>
        private void WindowClosingEvent(object sender)
        {
            CancelHistoryDialogCommand = null;
            ExportLicenseHistoryCommand = null;
            LicenseInventoryOnSortingCommand = null;
            WindowClosing = null;
            licenseHistories = null;
            LicenseHistoriesView = null;
        }
    }
}
