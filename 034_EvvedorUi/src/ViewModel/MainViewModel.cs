/*
 * Acts as the main window's view model. On construction it starts a background task that
 * subscribes the installed version for updates and fetches product updates online, then selects
 * tab 0 and wires the menu commands. The license and update inventory view models are created
 * lazily, through SelectedIndex, the first time tab index 0 or 1 is selected. The About, Settings
 * and license-history commands dim the window with the disabled adorner look and then show a modal
 * dialog. The window-closing command clears the commands and collections of whichever child view
 * models exist, and stops TimerService.
 */
using TimerServiceControl;
using Evvedor.Common.Configuration;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ExternalInterface.Updates;
using Evvedor.Ui.ExternalInterface.Updates.Models;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Input;


namespace Evvedor.Ui.ViewModel
{
    public class MainViewModel : ViewModelBase
    {
        #region Private Members

        ObservableCollection<ViewModelBase> _tabItems = new ObservableCollection<ViewModelBase>();
        ObservableCollection<string> _tabNames = new ObservableCollection<string>();

        private readonly ObservableCollection<ViewModelBase> views;
        /// <summary>
        /// Read by the background task that SMUpdate starts, so it must be assigned before SMUpdate
        /// is called.
        /// </summary>
        private readonly ProductUpdateManager productUpdateManager;
        private ViewModelBase _selectedTab;
        private int _selectedIndex;
        /// <summary>
        /// Set once the matching tab's view model has been loaded through SelectedIndex; nothing in
        /// this class resets it.
        /// </summary>
        private bool isLicenseLoaded;
        private bool isUpdateLoaded;


        private LicenseInventoryViewModel _licenseViewDataContext;
        private UpdateInventoryViewModel _updateInventoryDataContext;
        #endregion

        #region Public Methods
        public ICommand WindowClosing { get; set; }
        #endregion

        #region Constructor
        public MainViewModel()
        {
            productUpdateManager = new ProductUpdateManager();
            // Runs without being awaited, so the constructor returns while the subscription and
            // update fetch are still running.
            SMUpdate();

            // Goes through the property, not the field, so the LicenseInventoryViewModel is
            // created during construction.
            SelectedIndex = 0;

            OpenAboutDialogCommand = new BaseCommand(OpenAboutDialog);
            OpenSettingDialogCommand = new BaseCommand(OpenSettingDialog);
            OpenHelpCommand = new BaseCommand(OpenHelpWindow);
            OpenLicenseHistoryCommand = new BaseCommand(OpenLicenseHistory);
            WindowClosing = new BaseCommand(WindowClosingEvent);
        }

        private void SMUpdate()
        {
            var task = System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                try
                {


                    VersionUtility versionUtility = new VersionUtility();
                    // The installed version is converted to its string form because the
                    // subscription request carries it as text.
                    string smInstalledVersion = versionUtility.InstalledSMVersion.ToString();

                    var SubscribeSMRequest = new Evvedor.Ui.ExternalInterface.Updates.Models.SubscribeSM()
                    {
                        baseProductName = "SoftwareManager",
                        baseProductVersion = smInstalledVersion,
                        isInstaller = true
                    };
                    productUpdateManager.SubscribeSM(SubscribeSMRequest);
                    // Reads UserProfile.ProxyCredential at the moment the task runs, so it uses
                    // whatever credentials are stored by then.
                    productUpdateManager.GetProductUpdatesOnline(UserProfile.ProxyCredential);
                }
                catch (Exception exception)
                {
                    // The message goes into the {0} slot and "SubscribeSM" into {1}; the failure
                    // is only logged and is never shown to the user.
                    LogWriter.Error("MainViewModel.SubscribeSM", "Exception occurred on CLC call, response code {0} received for {1}.", exception.Message, "SubscribeSM");
                }
            }
            );

        }

        public int SelectedIndex
        {
            get
            {
                return _selectedIndex;
            }
            set
            {

                _selectedIndex = value;
               
                // Example: selecting 1 for the first time creates UpdateInventoryViewModel and
                // sets isUpdateLoaded; selecting 1 again does nothing beyond storing the value,
                // and any index other than 0 or 1 is only stored.
                if (value == 0 && !isLicenseLoaded)
                {
                    // Keeps a context that was already assigned through the public setter instead
                    // of replacing it.
                    if (LicenseViewDataContext == null)
                    {
                        LicenseViewDataContext = new LicenseInventoryViewModel();
                    }

                    isLicenseLoaded = true;
                }
                else if (value == 1 && !isUpdateLoaded)
                {
                    if (UpdateInventoryDataContext == null)
                    {
                        UpdateInventoryDataContext = new UpdateInventoryViewModel();
                    }

                    isUpdateLoaded = true;
                }
                // Raised on every assignment, even when the new index equals the old one.
                OnPropertyChanged("SelectedIndex");
            }
        }

        public LicenseInventoryViewModel LicenseViewDataContext
        {
            get => _licenseViewDataContext;
            set
            {
                _licenseViewDataContext = value;
                OnPropertyChanged("LicenseViewDataContext");
            }
        }

        public UpdateInventoryViewModel UpdateInventoryDataContext
        {
            get => _updateInventoryDataContext;
            set
            {
                _updateInventoryDataContext = value;
                OnPropertyChanged("UpdateInventoryDataContext");
            }
        }

        public ObservableCollection<ViewModelBase> TabItems
        {
            get { return _tabItems; }
            private set { _tabItems = value; OnPropertyChanged("TabItems"); }
        }
        public ObservableCollection<string> TabNames
        {
            get { return _tabNames; }
            private set { _tabNames = value; OnPropertyChanged("TabItems"); }
        }
        public ViewModelBase SelectedTab
        {
            get { return _selectedTab; }
            set
            {
                // Change notification fires only when a different reference is assigned.
                if (value != _selectedTab)
                {
                    _selectedTab = value;
                    OnPropertyChanged("SelectedTab");
                }
            }
        }

        public int SelectedView { get; set; }

        /// <summary>
        /// Reads Views at index SelectedView on each access; SelectedView itself raises no change
        /// notification.
        /// </summary>
        public object SelectedViewModel { get { return Views[SelectedView]; } }

        public ObservableCollection<ViewModelBase> Views { get { return views; } }

        public ICommand OpenAboutDialogCommand { get; set; }

        public ICommand OpenSettingDialogCommand { get; set; }
        public ICommand OpenHelpCommand { get; set; }
        public ICommand OpenLicenseHistoryCommand { get; set; }
        public ICommand OpenDownloaderCommand { get; set; }

        #endregion
        #region Map to Command

        /// <summary>
        /// Open About Dialog
        /// </summary>
        /// <param name="obj"></param>
        private void OpenAboutDialog(object obj)
        {
           // Dims the main window behind the modal dialog; ShowDialog blocks until the dialog is
           // closed.
           AdornSetter.ApplyDisabledLook();
            var window = new AboutDialog();
            window.ShowDialog();
        }

        private void OpenHelpWindow(object obj)
        {
            try
            {
                // Any failure to open the help file is only traced, with nothing shown to the
                // user.
                PdfHelper.OpenHelpFile();
            }
            catch (Exception ex)
            {
                LogWriter.Trace("MainViewModel.OpenHelpWindow", ex.Message);
            }
        }

        private void OpenLicenseHistory(object obj)
        {
            AdornSetter.ApplyDisabledLook();
            // The license-history dialog is constructed with null.
            LicenseHistoryDialog licenseHistoryDialog = new LicenseHistoryDialog(null);
            licenseHistoryDialog.ShowDialog();
        }
        /// <summary>
        /// Open Setting Dialog
        /// </summary>
        /// <param name="obj"></param>
        private void OpenSettingDialog(object obj)
        {
          AdornSetter.ApplyDisabledLook();
            SettingDialog setting = new SettingDialog();
            setting.ShowDialog();
        }

        private void WindowClosingEvent(object sender)
        {
            // Only view models that were created (their tab was opened) are cleared; a tab never
            // visited leaves its property null.
            if (LicenseViewDataContext != null)
            {
                LicenseViewDataContext.ActivateCommand = null;
                LicenseViewDataContext.ViewLicenseDetailsCommand = null;
                LicenseViewDataContext.LicenseInventories = null;
                LicenseViewDataContext.RefreshLicenseInventoryCommand = null;
                // TimerService is stopped only inside this branch, that is, only when the license
                // view model exists.
                TimerService.StopTimer();
            }


            if(UpdateInventoryDataContext != null)
            {
                UpdateInventoryDataContext.DisplayMarketingNoteCommand = null;
                UpdateInventoryDataContext.StartDownloadCommand = null;
                UpdateInventoryDataContext.CancelDownloadCommand = null;
                UpdateInventoryDataContext.PauseDownloadCommand = null;
                UpdateInventoryDataContext.ResumeDownloadCommand = null;
                UpdateInventoryDataContext.RefreshUpdateLicenseCommand = null;
                UpdateInventoryDataContext.OpenDownloadFileCommand = null;
                UpdateInventoryDataContext.OpenLicenseRequiredUrlInBrowserCommand = null;
                UpdateInventoryDataContext.OpenReleaseNotesUrlInBrowserCommand = null;
                UpdateInventoryDataContext.RefreshUpdateLicenseCommand = null;
                // The update collection is cleared after all of its commands.
                UpdateInventoryDataContext.ProductUpdates = null;

            }

        }

        #endregion
    }
}
