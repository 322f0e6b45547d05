/*
 * Backs the settings dialog, covering display language, proxy configuration and the list of online
 * licensing connection options. The constructor loads languages, then proxy settings; that proxy
 * load also decides whether the licensing service is reachable, which in turn decides whether
 * connection options are loaded at all. Property setters only record edits and set dirty flags.
 * The Save command reads those flags to decide what to persist through the licensing and update
 * managers, raises the machine tag event, closes the dialog and triggers a pending refresh. Adding
 * a custom option reads a text file whose raw bytes are kept on the new option so that a later
 * Save can send them.
 */
using TimerServiceControl;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows.Input;
using Microsoft.Win32;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Downloader;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.CultureSettings;
using Evvedor.Ui.Events;
using Evvedor.Ui.ExternalInterface.ApiBase;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.ExternalInterface.Updates;
using Evvedor.Ui.Model;
using Evvedor.Ui.Common;
using Evvedor.Ui.Constants;
using Evvedor.Ui.Properties;
using Evvedor.Ui.View;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// The view model holding the logic for the setting dialog box view.
    /// </summary>
    public class SettingDialogViewModel : ViewModelBase
    {
        /// <summary>
        /// The instance of culture setting.
        /// </summary>
        private readonly CultureSetting cultureSetting;
        /// <summary>
        /// Used for proxy details, connection option parsing, connection option saving and
        /// connection status checks.
        /// </summary>
        private readonly LicensingManager licensingManager;
        /// <summary>
        /// Receives the same proxy and connection option data as the licensing manager whenever
        /// Save writes them.
        /// </summary>
        private readonly Evvedor.Ui.ExternalInterface.Updates.ProductUpdateManager productUpdateManager;
        private string selectedLanguage;
        private OnlineLicensingOption selectedOnlineLicensingOption;
        private string proxyHostUrl;
        private string proxyPortNo;
        /// <summary>
        /// Set to true by LoadProxySettings before its service call and reset to false only when
        /// that call fails with message "205"; it gates all proxy and licensing option work in
        /// Save.
        /// </summary>
        private bool isJalberioLicenseServiceRunning;
        /// <summary>
        /// Dirty flag set by every proxy property setter and by a selection change; Save writes
        /// proxy settings only when it is true.
        /// </summary>
        private bool isProxyDataChanged;
        /// <summary>
        /// Set by CheckProxyIpStatus after it has shown its own error dialog, so Save can stop
        /// without also showing the generic failure dialog.
        /// </summary>
        private bool isProxyCustomErrorDisplayed;
        /// <summary>
        /// Set only by the SelectedOnlineLicensingOption setter; it triggers the confirmation
        /// dialog, the batch save and the machine tag event in Save.
        /// </summary>
        private bool isOnlineLicensingOptionChanged;
        private bool isManualConfig;
        private bool isNoneConfiguration;
        private ObservableCollection<OnlineLicensingOption> onlineLicensingOptions;
        private string validationMessage;

        /// <summary>
        /// Initializes a new instance of the <see cref="SettingDialogViewModel"/> class.
        /// </summary>
        public SettingDialogViewModel()
        {
            // Commands are created first so they exist before any binding reads them.
            InitializeBaseCommand();
            // Set the current selected language
            licensingManager = new LicensingManager();
            cultureSetting = new CultureSetting();
            // Preselects the current culture; GetLanguages assigns it again through the property
            // once the language list exists.
            selectedLanguage = UserProfile.CurrentUserCulture.Name;
            GetLanguages();
            // Must run before the check below, because it is the only place that sets whether the
            // licensing service is running.
            LoadProxySettings();
            if (IsJalberioLicenseServiceRunning)
            {
                LoadOnlineLicensingOptions();
            }

            // Only Save uses this, so it can be created after the loads above.
            productUpdateManager = new ProductUpdateManager();
        }

        /// <summary>
        /// Occurs when the machine tag needs to be refreshed.
        /// </summary>
        public event SwmEventHandler<object> RefreshMachineTagEventHandler;

        /// <summary>
        /// Gets or sets close dialog.
        /// </summary>
        public ICommand CloseSettingDialogCommand { get; private set; }

        /// <summary>
        /// Gets or sets RemoveSelectedOnlineLicensingOption.
        /// </summary>
        public ICommand RemoveSelectedOnlineLicensingOptionCommand { get; private set; }

        /// <summary>
        /// Gets or sets AddCustomOnlineLicensingOption.
        /// </summary>
        public ICommand AddCustomOnlineLicensingOptionCommand { get; private set; }

        /// <summary>
        /// Gets or sets language.
        /// </summary>
        public ObservableCollection<KeyValuePair<string, string>> Languages { get; set; }

        /// <summary>
        /// Gets or sets the save application settings.
        /// </summary>
        public ICommand SaveCommand { get; private set; }

        /// <summary>
        /// Replacing the whole collection raises a change notification, which is how a re-sorted
        /// list reaches the view.
        /// </summary>
        public ObservableCollection<OnlineLicensingOption> OnlineLicensingOptions
        {
            get => onlineLicensingOptions;

            set
            {
                onlineLicensingOptions = value;
                OnPropertyChanged("OnlineLicensingOptions");
            }
        }

        /// <summary>
        /// Shows an inline message; proxy host, port and None setters clear it so a stale error
        /// disappears as soon as the user edits.
        /// </summary>
        public string ValidationMessage
        {
            get => validationMessage;

            set
            {
                validationMessage = value;
                OnPropertyChanged("ValidationMessage");
            }
        }

        public bool IsJalberioLicenseServiceRunning
        {
            get => isJalberioLicenseServiceRunning;

            set
            {
                isJalberioLicenseServiceRunning = value;
                OnPropertyChanged("IsJalberioLicenseServiceRunning");
            }
        }

        public string SelectedLanguage
        {
            get => selectedLanguage;

            set
            {
                selectedLanguage = value;
                OnPropertyChanged("SelectedLanguage");
            }
        }

        /// <summary>
        /// Null assignments are ignored, so clearing the bound selection never marks licensing or
        /// proxy data as changed.
        /// </summary>
        public OnlineLicensingOption SelectedOnlineLicensingOption
        {
            get => selectedOnlineLicensingOption;
            set
            {
                if (value == null)
                {
                    return;
                }

                // Writes the backing field and also makes the chosen option the only one with
                // IsCurrent set.
                OnlineLicensingOptionSelectionChanged(value);
                OnPropertyChanged("SelectedOnlineLicensingOption");
                isOnlineLicensingOptionChanged = true;
                // A connection option change also forces proxy settings to be saved again.
                isProxyDataChanged = true;
            }
        }

        /// <summary>
        /// Every write marks proxy data dirty, even when the new value equals the old one.
        /// </summary>
        public string ProxyHostUrl
        {
            get => proxyHostUrl;

            set
            {
                proxyHostUrl = value;
                ValidationMessage = string.Empty;
                OnPropertyChanged("ProxyHostUrl");
                isProxyDataChanged = true;
            }
        }

        /// <summary>
        /// Unlike host and port, this setter leaves ValidationMessage in place.
        /// </summary>
        public bool IsManualConfiguration
        {
            get => isManualConfig;

            set
            {
                isManualConfig = value;
                OnPropertyChanged("IsManualConfiguration");
                isProxyDataChanged = true;
            }
        }

        public bool IsNoneConfiguration
        {
            get => isNoneConfiguration;

            set
            {
                isNoneConfiguration = value;
                ValidationMessage = string.Empty;
                OnPropertyChanged("IsNoneConfiguration");
                isProxyDataChanged = true;
            }
        }

        public string ProxyPortNo
        {
            get => proxyPortNo;

            set
            {
                proxyPortNo = value;
                ValidationMessage = string.Empty;
                OnPropertyChanged("ProxyPortNo");
                isProxyDataChanged = true;
            }
        }

        /// <summary>
        /// Supplied from outside; Save and the close command invoke it to close the view.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Handles the close dialog settings event.
        /// </summary>
        private void CloseSettingDialog(object sender)
        {
            // Close dialog
            CloseDialogBox.Invoke();
            // Undoes the disabled look that Save and the add command apply while their modal
            // dialogs are open.
            AdornSetter.RemoveDisabledLook();
            // Runs whatever refresh was queued while the dialog was open.
            TimerService.ExecutePendingRefresh();
        }

        private void Save(object sender)
        {
            UiHelper.SetBusyState();

            // Save stops when the update service cannot return proxy details; the reason has
            // already been shown by HandleApiException.
            if (!CheckUpdateServiceRunning())
            {
                return;
            }

            if (isOnlineLicensingOptionChanged)
            {
                // The rest of the UI is dimmed while the connection change confirmation is shown;
                // choosing No undoes this and saves nothing.
                AdornSetter.ApplyDisabledLook();
                var connectionChangedInfoDialog = new ConnectionChangedInfoDialog();
                connectionChangedInfoDialog.ShowDialog();
                if (connectionChangedInfoDialog.DialogResult == ConnectionChangedInfoDialogResult.No)
                {
                    AdornSetter.RemoveDisabledLook();
                    return;
                }

            }

            // A blank port becomes "80". It is written to the backing field, so the dirty flag is
            // not touched and the value is already set before SaveProxySettings converts it to an
            // integer.
            proxyPortNo = string.IsNullOrWhiteSpace(ProxyPortNo) ? "80" : ProxyPortNo;

            // Manual proxy mode needs a host; the dialog stays open with an inline message instead
            // of a failure dialog.
            if (IsJalberioLicenseServiceRunning && isManualConfig && string.IsNullOrWhiteSpace(proxyHostUrl))
            {
                ValidationMessage = Resource.SAM_SettingsDialogEnterProxyDetails;
                return;
            }

            UiHelper.SetBusyState();
            // Each flag starts true, so a part that is skipped counts as successful in the
            // combined check below.
            bool isPrefSaved = true;
            bool isProxySaved = true;
            bool isLicnestionnSaved = true;
            ValidationMessage = string.Empty;
            try
            {
                // Save UI preference here
                cultureSetting.SaveUserDisplayLanguagePreference(SelectedLanguage);
            }
            catch (Exception)
            {
                // A failed language save is not reported at once; it shows up later through the
                // combined failure dialog.
                isPrefSaved = false;
            }

            if (IsJalberioLicenseServiceRunning && isProxyDataChanged)
            {
                // Returns false on an invalid manual IP, a failed proxy reachability check, a port
                // that Convert.ToInt32 cannot parse, or a service error.
                isProxySaved = SaveProxySettings();

                // this is used to handle the case where there is a manaul configuration data with no proxy ip changes done.
                if (!isNoneConfiguration && isProxyCustomErrorDisplayed)
                {
                    // In manual mode, after CheckProxyIpStatus has already shown its error, Save
                    // stops quietly and the dialog stays open.
                    return;
                }
            }

            if (IsJalberioLicenseServiceRunning && isOnlineLicensingOptionChanged)
            {
                // Sends the whole option list, including any custom file contents, to both
                // managers.
                isLicnestionnSaved = SaveOnlineLicensingOptions();
            }

            // A single failed part shows one generic error, and the dialog stays open so the user
            // can retry.
            if (!(isPrefSaved && isProxySaved && isLicnestionnSaved))
            {
                new NotificationDialog(Resource.SAM_WindowTitle_Save_Failed, Resource.SAM_SettingsSaveErrorMessage, UiHelper.DialogType.Error).ShowMessage();
                return;
            }

            if (isOnlineLicensingOptionChanged && isLicnestionnSaved)
            {
                // Raised under the same key that InitializeBaseCommand pairs with this view
                // model's event.
                SwmEventPublisher<object>.RaiseEvent(
                        "MachineTagEvent",
                        this,
                        new SwmEventArgs<object>("MachineTag"));
            }

            // Online licensing counts as enabled only when an option is selected and its Guid is
            // not "0". When the service was down, options were never loaded, the selection is null
            // and this evaluates to false.
            UserProfile.IsOnlineLicensingEnabled = SelectedOnlineLicensingOption != null &&
                                                    !SelectedOnlineLicensingOption.Guid.Equals("0");

            if (SelectedOnlineLicensingOption != null)
            {
                // Later proxy reachability checks test against this portal address.
                SamConstants.LicensingPortalAddress = SelectedOnlineLicensingOption.LicPortalUrl;
            }

            CloseDialogBox.Invoke();
            AdornSetter.RemoveDisabledLook();
            if (isLicnestionnSaved)
            {
                // Marks a product update refresh as pending and runs it straight away, so the new
                // connection settings take effect.
                TimerService.RefreshProductUpdatePending = true;
                TimerService.ExecutePendingRefresh();
            }

        }

        /// <summary>
        /// Removes the option only from the in-memory list; nothing is persisted until Save sends
        /// the remaining list.
        /// </summary>
        private void RemoveSelectedOnlineLicensingOption(object sender)
        {
            if (SelectedOnlineLicensingOption == null)
            {
                return;
            }

            OnlineLicensingOptions.Remove(SelectedOnlineLicensingOption);
            // Goes through the property setter, so the change is marked dirty and the default
            // option becomes current.
            SelectedOnlineLicensingOption = OnlineLicensingOptions.FirstOrDefault(o => o.IsDefault);
        }

        /// <summary>
        /// Handles checkupdate service
        /// </summary>
        public bool CheckUpdateServiceRunning()
        {
            bool isCUpdateSersviceRunning = true;
            try
            {
                // A local manager is used for this probe; the GetProxyDetails call is made only
                // for its side effect of throwing ApiException when the update service fails.
                ProductUpdateManager productUpdateManager = new ProductUpdateManager();
                productUpdateManager.GetProxyDetails();
            }
            catch (ApiException e)
            {
                // Shows the error text mapped from the exception's error code before the method
                // returns false.
                HandleApiException(e);
                isCUpdateSersviceRunning = false;
            }

            return isCUpdateSersviceRunning;
        }

        /// <summary>
        /// Handles the add custom online licensing option.
        /// </summary>
        private void AddCustomOnlineLicensingOptionEventHandler(object sender)
        {
            // The surrounding UI stays dimmed for the whole flow and is restored at the end,
            // whether the user picks a file or cancels.
            AdornSetter.ApplyDisabledLook();
            OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog()
            {
                Filter = "Text files (*.txt)|*.txt",
                Multiselect = false
            };

            bool? result = dlg.ShowDialog();
            if (result == true)
            {
                UiHelper.SetBusyState();
                // Both helpers show their own error dialog and signal failure, by returning false
                // or null, so no second dialog follows from here.
                if (ReadCustomOnlineLicensingFileContent(dlg.FileName, out var fileContent))
                {
                    try
                    {
                        var connectionOption = ReadConnectionOptionFromFileContent(fileContent);
                        if (connectionOption != null)
                        {
                            // The new option starts as current and keeps the raw file bytes.
                            // Options loaded from the service carry null data, so only added
                            // options send content when saved.
                            OnlineLicensingOption newOption = new OnlineLicensingOption()
                            {
                                Guid = connectionOption.Guid,
                                DisplayName = connectionOption.DisplayName,
                                IsCurrent = true,
                                IsStandard = connectionOption.IsStandard,
                                ConnectionData = fileContent,
                                LicPortalUrl = connectionOption.LicPortalUrl
                            };

                            // Duplicates are detected by Guid alone. A match is never replaced;
                            // the user only gets a warning that names the existing option and says
                            // whether it is standard or custom.
                            var existingOption = OnlineLicensingOptions.FirstOrDefault(o => o.Guid.Equals(newOption.Guid));
                            if (existingOption == null)
                            {
                                // Here the new option is added newly added to the list.
                                AddCustomOnlineLicensingOptionToComboBox(newOption);
                                // Setting it through the property marks the options and proxy data
                                // as changed for Save.
                                SelectedOnlineLicensingOption = newOption;
                            }
                            else if (existingOption.IsStandard)
                            {
                                // Here the option already exists. Type of option is standard
                                var dialog = new NotificationDialog(
                                    Resource.SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION,
                                    string.Format(Resource.SAM_CUSTOM_ONLINE_LICENSING_STANDARD_OPTION_ALREADY_EXISTS, existingOption.DisplayName),
                                    UiHelper.DialogType.Warning);
                                dialog.ShowMessage();
                            }
                            else if (!existingOption.IsStandard)
                            {
                                // Here the option already exists. Type of the option is custom.
                                var dialog = new NotificationDialog(
                                    Resource.SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION,
                                    string.Format(Resource.SAM_CUSTOM_ONLINE_LICENSING_CUSTOM_OPTION_ALREADY_EXISTS, existingOption.DisplayName),
                                    UiHelper.DialogType.Warning);
                                dialog.ShowMessage();
                            }
                        }
                    }
                    catch (Exception exception)
                    {
                        // Untill we get ErrorCode or Response for this case we write to the log file
                        LogWriter.Trace("OfflineLicensingDialogViewModel.ValidateInput", exception.Message);
                        var dialog = new NotificationDialog(
                            Resource.SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION_FAILED,
                            Resource.SAM_CUSTOM_ONLINE_LICENSING_OPTION_BAD_FILE,
                            UiHelper.DialogType.Error);
                        dialog.ShowMessage();
                    }
                }
            }
            AdornSetter.RemoveDisabledLook();
        }

        /// <summary>
        /// Add the custom online licensing option
        /// </summary>
        /// <param name="onlineConnectionOption"></param>
        private void AddCustomOnlineLicensingOptionToComboBox(OnlineLicensingOption onlineConnectionOption)
        {
            // The option is added to the current collection, which is then replaced by a sorted
            // copy. Because it is not standard, the new option ends up among the custom entries in
            // name order.
            var options = OnlineLicensingOptions;
            options.Add(onlineConnectionOption);
            OnlineLicensingOptions = new ObservableCollection<OnlineLicensingOption>(SortOnlineLicensingOptions(options));
        }

        private bool ReadCustomOnlineLicensingFileContent(string customLicensingOptionFilePath, out byte[] customLicensingFileContent)
        {
            customLicensingFileContent = null;

            try
            {
                // The whole file is read as bytes, because the licensing manager parses the raw
                // content and Save later sends the same bytes.
                customLicensingFileContent = File.ReadAllBytes(customLicensingOptionFilePath);
                return true;
            }
            catch (Exception exception)
            {
                // Any read error, such as a missing file or denied access, is logged and shown;
                // the out value stays null.
                LogWriter.Trace("SettingDialogViewModel.ReadCustomOnlineLicensingFileContent", exception.Message);
                var dialog = new NotificationDialog(
                    Resource.SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION_FAILED,
                    Resource.SAM_CUSTOM_ONLINE_LICENSING_OPTION_BAD_FILE,
                    UiHelper.DialogType.Error);
                dialog.ShowMessage();
                return false;
            }
        }

        private ConnectionOption ReadConnectionOptionFromFileContent(byte[] fileContent)
        {
            try
            {
                // A parse failure is shown as a bad file and turned into null, which the caller
                // skips over.
                return licensingManager.ReadConnectionOption(fileContent);
            }
            catch (Exception exception)
            {
                LogWriter.Trace("SettingDialogViewModel.ReadConnectionOptionFromFileContent", exception.Message);
                var dialog = new NotificationDialog(
                    Resource.SAM_WINDOW_TITLE_ADD_CUSTOM_OPTION_FAILED,
                    Resource.SAM_CUSTOM_ONLINE_LICENSING_OPTION_BAD_FILE,
                    UiHelper.DialogType.Error);
                dialog.ShowMessage();
                return null;
            }
        }

        /// <summary>
        /// Method to load languages defined in the constant class.
        /// </summary>
        private void GetLanguages()
        {
            try
            {
                // Languages are ordered by key, the value used as SelectedLanguage.
                Languages = new ObservableCollection<KeyValuePair<string, string>>(cultureSetting.GetAllLanguage().OrderBy(l => l.Key));
                SelectedLanguage = UserProfile.CurrentUserCulture.Name;

                // The reset warning appears once; clearing the flag stops later dialogs from
                // showing it again.
                if (UserProfile.IsCultureInvalid)
                {
                    NotificationDialog infoDialog = new NotificationDialog(Resource.SAM_LanguageResetWarningHeaderText, Resource.SAM_LANGUAGE_RESET_MESSAGE, UiHelper.DialogType.Warning);
                    infoDialog.ShowMessage();
                    UserProfile.IsCultureInvalid = false;
                }
            }
            catch (Exception settingsLoadException)
            {
                // A load failure only logs a warning, which can leave Languages null.
                LogWriter.Warning("SettingDialogViewModel.GetLanguages", settingsLoadException.Message);
            }
        }

        private void LoadOnlineLicensingOptions()
        {
            // The fetched options are sorted before binding, so standard entries come first.
            OnlineLicensingOptions = new ObservableCollection<OnlineLicensingOption>(SortOnlineLicensingOptions(GetAllOnlineLicensingOptions()));
            // In the below code (if there are no current options saved) select the default option.
            selectedOnlineLicensingOption = OnlineLicensingOptions.FirstOrDefault(o => o.IsCurrent) ?? OnlineLicensingOptions.FirstOrDefault();
        }

        private IEnumerable<OnlineLicensingOption> GetAllOnlineLicensingOptions()
        {
            // An empty list is the result when the service call throws, which leaves the combo box
            // empty.
            IEnumerable<OnlineLicensingOption> enumerableOnlineLicensingOptions = new List<OnlineLicensingOption>();
            try
            {
                //There is no need to select the current server connection option
                var licensingOptions = licensingManager.GetOnlineLicensingOptions(new GetConnectionOptionRequest() { IsCurrent = false });
                enumerableOnlineLicensingOptions = licensingOptions.Select(option => new OnlineLicensingOption()
                {
                    Guid = option.Guid,
                    DisplayName = option.IsStandard ? TranslationSource.Instance[option.DisplayName] : option.DisplayName,
                    IsCurrent = option.IsCurrent,
                    IsStandard = option.IsStandard,
                    LicPortalUrl = option.LicPortalUrl,
                    ConnectionData = null,
                    IsDefault = option.IsDefault
                });
            }
            catch (Exception exception)
            {
                LogWriter.Error("SettingDialogViewModel.GetAllOnlineLicensingOptions", "Exception occurred on CLC call, response code {0} received for {1}.", new[] { exception.Message, MethodList.GetOnlineLicensingOptions.ToString() });
            }

            return enumerableOnlineLicensingOptions;
        }

        /// <summary>
        /// Returns the sorted list of licensing options.
        /// </summary>
        /// <param name="connectionOptions"></param>
        /// <returns></returns>
        private IEnumerable<OnlineLicensingOption> SortOnlineLicensingOptions(IEnumerable<OnlineLicensingOption> connectionOptions)
        {
            // Builds four groups in order: standard default options, the standard option with Guid
            // "0", the remaining standard options by name, then custom options by name. For
            // example, the standard entries {B, default A, "0"} plus custom {Z, C} become A, "0",
            // B, C, Z.
            List<OnlineLicensingOption> sortedConnectionOptions = new List<OnlineLicensingOption>();
            IList<OnlineLicensingOption> connections = connectionOptions as IList<OnlineLicensingOption> ?? connectionOptions.ToList();
            // An empty input gives an empty list.
            if (connectionOptions != null && connections.Any())
            {
                sortedConnectionOptions.AddRange(connections.Where(o => o.IsStandard && o.IsDefault));
                sortedConnectionOptions.AddRange(connections.Where(o => o.IsStandard && o.Guid.ToString().Equals("0")));
                sortedConnectionOptions.AddRange(connections.Where(o => o.IsStandard && !o.IsDefault && !o.Guid.ToString().Equals("0")).OrderBy(o => o.DisplayName));
                sortedConnectionOptions.AddRange(connections.Where(o => !o.IsStandard).OrderBy(o => o.DisplayName));
            }

            return sortedConnectionOptions;
        }

        /// <summary>
        /// Initializes the command initialization.
        /// </summary>
        private void InitializeBaseCommand()
        {
            CloseSettingDialogCommand = new BaseCommand(CloseSettingDialog);
            SaveCommand = new BaseCommand(Save);
            RemoveSelectedOnlineLicensingOptionCommand = new BaseCommand(RemoveSelectedOnlineLicensingOption);
            AddCustomOnlineLicensingOptionCommand = new BaseCommand(AddCustomOnlineLicensingOptionEventHandler);
            // Pairs the "MachineTagEvent" key raised by Save with this view model's refresh event.
            SwmEventPublisher<object>.AddEvent("MachineTagEvent", RefreshMachineTagEventHandler);
        }

        /// <summary>
        /// Method to load the current proxy settings.
        /// </summary>
        private void LoadProxySettings()
        {
            try
            {
                // This the case, no exceptions were thrown. CMC is up
                IsJalberioLicenseServiceRunning = true;
                // Any exception from this call means the service did not answer; message "205" is
                // then taken to mean it is not running.
                var licManagerProxySetting = licensingManager.GetProxyDetails();
                if (licManagerProxySetting == null)
                {
                    // A null result keeps the empty proxy fields, and the service is still treated
                    // as running.
                    return;
                }

                // Backing fields are written so that loading does not set the proxy dirty flag or
                // clear the validation message.
                proxyHostUrl = licManagerProxySetting.ProxyHostUrl;
                proxyPortNo = licManagerProxySetting.ProxyPortNo;
                isManualConfig = licManagerProxySetting.IsManual;
                isNoneConfiguration = !IsManualConfiguration;
            }
            catch (Exception ex)
            {
                LogWriter.Info("SettingDialogViewModel.LoadProxySettings", "Exception occurred on CLC call, response code {0} received for {1}.",
                           new[] { ex.Message, MethodList.GetProxyDetails.ToString() });
                // A "205" message only hides the licensing features; any other message shows its
                // mapped error text.
                if (ex.Message == "205")
                {
                    IsJalberioLicenseServiceRunning = false;
                }
                else
                {
                    NotificationDialog notificationDialog = new NotificationDialog(
                                                        Resource.SAM_WindowTitleForGenericError,
                                                        UserNotification.GetNotification(ex.Message),
                                                        UiHelper.DialogType.Error);
                    notificationDialog.ShowMessage();
                }
            }
        }

        /// <summary>
        /// Validates IP Address
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private bool ValidateProxyURL(string value)
        {
            // An empty host is accepted, so the check applies only when a value is present.
            if (string.IsNullOrEmpty(value))
            {
                return true;
            }

            var strIpAddress = value.Split('.');

            if (strIpAddress.Length != 4)
            {
                return false;
            }

            return strIpAddress.All(item => byte.TryParse(item, out var value1));
        }

        private bool SaveProxySettings()
        {
            try
            {
                // In manual mode, a failed IP format check skips the reachability check; an IP
                // that passes is then tested against the portal.
                if (IsManualConfiguration && (!ValidateProxyURL(proxyHostUrl) || !CheckProxyIpStatus()))
                {
                    return false;
                }

                // The profile copy stores the port as an integer, while both service requests keep
                // the string.
                UserProfile.ProxySettings = new ProxySettings()
                {
                    IsProxyRequired = IsManualConfiguration,
                    ProxyHostUrl = proxyHostUrl,
                    ProxyPortNo = Convert.ToInt32(ProxyPortNo)
                };

                licensingManager.SetProxyDetails(new ProxySettingRequest()
                {
                    ProxyHostUrl = proxyHostUrl?.Trim(),
                    ProxyPortNo = ProxyPortNo,
                    IsManual = IsManualConfiguration
                });

                productUpdateManager.SetProxyDetails(new ProxySettingRequest()
                {
                    ProxyHostUrl = proxyHostUrl,
                    ProxyPortNo = ProxyPortNo,
                    IsManual = IsManualConfiguration
                });
                return true;
            }
            catch (Exception exception)
            {
                LogWriter.Error("SettingDialogViewModel.SaveProxySettings", "Exception occurred on CLC call, response code {0} received for {1}.",
                       new[] { exception.Message, MethodList.SetProxyDetails.ToString() });
                return false;
            }
        }

        private void OnlineLicensingOptionSelectionChanged(OnlineLicensingOption selectedOption)
        {
            // When the passed option is null, the default option is used; when neither exists,
            // nothing changes.
            selectedOnlineLicensingOption = selectedOption ?? OnlineLicensingOptions.FirstOrDefault(o => o.IsDefault);
            if (selectedOnlineLicensingOption == null)
            {
                return;
            }

            selectedOnlineLicensingOption.IsCurrent = true;
            if (OnlineLicensingOptions.Any())
            {
                // Clears IsCurrent on every other option, so at most one Guid is marked current
                // when the list is sent in Save.
                OnlineLicensingOptions.ToList().ForEach(option => option.IsCurrent = option.Guid.Equals(selectedOnlineLicensingOption.Guid));
            }
        }

        private bool SaveOnlineLicensingOptions()
        {
            bool isCluUp = false;
            // Used for sending the call to update engine.
            SaveConnectionOptionsRequest updEngineRequest = new SaveConnectionOptionsRequest();

            try
            {
                // Every option in the list is sent with its Guid, current flag and any file
                // content loaded for a custom option.
                updEngineRequest = new SaveConnectionOptionsRequest()
                {
                    ConnectionOptionData = OnlineLicensingOptions.Select(option => new ConnectionOptionData()
                    {
                        Guid = option.Guid,
                        IsCurrent = option.IsCurrent,
                        ConnectionData = option.ConnectionData
                    })
                };
                //This batch CLU call will delete the old connection file
                //followed by adding the new connection files.
                licensingManager.BatchSaveOnlineLicensingOptions(updEngineRequest);
                productUpdateManager.SaveConnections(updEngineRequest);
                isCluUp = true;
                return true;
            }
            catch (Exception exception)
            {
                if (!isCluUp)
                {
                    productUpdateManager.SaveConnections(updEngineRequest);
                    return true;
                }

                LogWriter.Error("SettingDialogViewModel.SaveOnlineLicensingOptions", "Exception occurred on CLC call, response code {0} received for {1}.",
                       new[] { exception.Message, MethodList.BatchSaveOnlineLicensingOptions.ToString() });
                return false;
            }
        }

        /// <summary>
        /// Any non-success status, or any exception from the status call, is treated as needing
        /// proxy credentials.
        /// </summary>
        private bool CheckIsProxyCredentialRequired()
        {
            bool requireCredential = false;
            try
            {
                var connectionStatus = licensingManager.GetConnectionStatus(UserProfile.ProxyCredential);
                if (connectionStatus.ConnectionStatus != (int)ApiConstants.ClientRequestStatus.Success)
                {
                    requireCredential = true;
                }
            }
            catch (Exception)
            {
                requireCredential = true;
            }
            return requireCredential;
        }

        private bool CheckProxyIpStatus()
        {
            string proxyUrl = string.Format("http://{0}:{1}", proxyHostUrl, ProxyPortNo);

            // Tests whether the current licensing portal can be reached through that proxy.
            if (!AppHelper.CheckProxyStatus(SamConstants.LicensingPortalAddress, proxyUrl, null, true))
            {
                LogWriter.Error("GetConnectionStatus", Resource.SAM_USRMSG_PROXY_SERVER_ERROR);
                var dialog = new NotificationDialog(
                Resource.SAM_WindowTitle_Save_Failed,
                Resource.SAM_USRMSG_PROXY_SERVER_ERROR,
                UiHelper.DialogType.Error);
                dialog.ShowMessage();
                // The flag tells Save that the user has already seen this specific error.
                isProxyCustomErrorDisplayed = true;
                return false;
            }

            // Reset on success, so an error from an earlier attempt does not stop a later Save.
            isProxyCustomErrorDisplayed = false;
            return true;
        }


        private void HandleApiException(ApiException ex)
        {
            // The user message is looked up from the numeric error code, turned into a string.
            NotificationDialog notificationDialog = new NotificationDialog(
                                                Resource.SAM_WindowTitleForGenericError,
                                                UserNotification.GetNotification(ex.ErrorCode.ToString()),
                                                UiHelper.DialogType.Error);
            notificationDialog.ShowMessage();
        }
    }
}
