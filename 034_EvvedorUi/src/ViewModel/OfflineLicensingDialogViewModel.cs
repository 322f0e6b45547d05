namespace Evvedor.Ui.ViewModel
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.IO;
    using System.Linq;
    using System.Windows;
    using System.Windows.Input;

    using Microsoft.Win32;

    using Evvedor.Common.Configuration;
    using Evvedor.Common.Dto.Services.DataContracts;
    using Evvedor.Common.Dto.Services.DataContracts.CommonCompanionContracts;
    using Evvedor.Common.Dto.Services.ServiceContracts;
    using Evvedor.Ui.AdornDecorator;
    using Evvedor.Ui.Common;
    using Evvedor.Ui.Constants;
    using Evvedor.Ui.Events;
    using Evvedor.Ui.ExternalInterface.MLDA.Impl;
    using Evvedor.Ui.Model;
    using Evvedor.Ui.Properties;
    using Evvedor.Ui.Services;
    using Evvedor.Ui.Utility;
    using Evvedor.Ui.View;

    /// <summary>
    /// View model class for OfflineLicensingDialog.
    /// </summary>
    internal class OfflineLicensingDialogViewModel : ViewModelBase
    {
        /// <summary>
        /// List of valid extensions.
        /// </summary>
        private static readonly HashSet<string> ValidExtensions = new HashSet<string> { ".txt", ".zip", ".7z", ".rar", ".gz" };

        /// <summary>
        /// Service instance of licensing manager.
        /// </summary>
        private readonly ILicenseManager licenseManager;

        /// <summary>
        /// OfflineLicenseActivation instance for offline activation.
        /// </summary>
        private readonly IOfflineLicenseActivation offlineLicenseActivation;

        /// <summary>
        /// Backing store for action type value.
        /// </summary>
        private ActionType actionType;

        /// <summary>
        /// Backing store for activation in progress message visibility.
        /// </summary>
        private Visibility activationInProgressMessageVisibility = Visibility.Collapsed;

        /// <summary>
        /// Backing store for activate button visibility property.
        /// </summary>
        private Visibility activateButtonVisibility = Visibility.Collapsed;

        /// <summary>
        /// Backing store for deactivate button visibility property.
        /// </summary>
        private Visibility deactivateButtonVisibility = Visibility.Collapsed;

        /// <summary>
        /// Backing store for content of offline licensing dialog.
        /// </summary>
        private string dialogContent;

        /// <summary>
        /// Backing store for display feature name.
        /// </summary>
        private string displayFeatureName;

        /// <summary>
        /// Backing store for deactivationStatus.
        /// </summary>
        private DeactivateModel deactivationStatus;

        /// <summary>
        /// Cache Data.
        /// </summary>
        private LicensedQuantityCache licensedQuantityCache;

        /// <summary>
        /// Cache Data.
        /// </summary>
        private IDictionary<string, StackableQuantity> cacheData;

        /// <summary>
        /// Backing store for feature name.
        /// </summary>
        private string featureName;

        /// <summary>
        /// Backing store for file path values.
        /// </summary>
        private IEnumerable<string> licenseFilesPath;

        /// <summary>
        /// Backing store for file path validation messages.
        /// </summary>
        private string licenseFilePathValidationMessage;

        /// <summary>
        /// Backing store for license string.
        /// </summary>
        private string licenseString;

        /// <summary>
        /// Backing store for license string validation messages.
        /// </summary>
        private string licenseStringValidationMessage;

        /// <summary>
        /// Tracks the licensing portal address.
        /// </summary>
        private string licensingPortalAddress;

        /// <summary>
        /// Dialog content message.
        /// </summary>
        private string offlineDialogContent;

        /// <summary>
        /// Backing store for selected offline options.
        /// </summary>
        private OfflineOption selectedOfflineOption;

        /// <summary>
        /// Backing store for title of offline license dialog.
        /// </summary>
        private string title;

        /// <summary>
        /// Backing store for MultipleLicenseActivationState values holding license details of multiple license.
        /// </summary>
        private MultipleLicenseActivationState multipleLicenseActivationStates;

        /// <summary>
        /// Backing store for LicenseFilePathDataModel Collection.
        /// </summary>
        private ObservableCollection<MultipleSelectedFilePathDetails> licenseFilePathCollection = new ObservableCollection<MultipleSelectedFilePathDetails>();

        /// <summary>
        /// Backing store for success license activate response.
        /// </summary>
        private List<MultipleLicenseActivateResponse> successLicenseActivateResponses;

        /// <summary>
        /// Backing store for unsuccess license activate response.
        /// </summary>
        private List<MultipleLicenseActivateResponse> unsuccessLicenseActivateResponses;

        /// <summary>
        /// Backing store for isMultipleActivation.
        /// </summary>
        private bool isMultipleActivation;

        /// <summary>
        /// Initializes a new instance of the <see cref="OfflineLicensingDialogViewModel"/> class.
        /// </summary>
        /// <param name="actionType">Holds the enum value of action type i.e Activation/Deactivation.</param>
        /// <param name="deactivateModel">Holds the status of deactivation. </param>
        public OfflineLicensingDialogViewModel(ActionType actionType, DeactivateModel deactivateModel)
        {
            // Commands are created before any property is set, so bindings never see null commands
            // once property change notifications start firing.
            this.InitializeBaseCommand();
            this.licenseManager = new LicensingManager();

            this.ActionType = actionType;

            this.LicensingPortalAddress = SamConstants.LicensingPortalAddress;

            // This assigns the field to itself through the setter, so DisplayFeatureName stays
            // null here; the only effect is a property change notification.
            this.DisplayFeatureName = this.displayFeatureName;

            this.DeactivationStatus = deactivateModel;

            this.BaseProductName = deactivateModel.BaseProductName;

            this.BaseProductVersion = deactivateModel.BaseProductVersion;

            this.ActivationId = deactivateModel.ActivationId;

            this.licensedQuantityCache = LicensedQuantityCache.GetInstance();

            this.cacheData = this.licensedQuantityCache.GetLicensedQuantityCache();

            this.multipleLicenseActivationStates = new MultipleLicenseActivationState();

            this.successLicenseActivateResponses = new List<MultipleLicenseActivateResponse>();
            this.unsuccessLicenseActivateResponses = new List<MultipleLicenseActivateResponse>();

            // The feature name and version are passed while still unset, because nothing in this
            // constructor assigns FeatureName or FeatureVersion before this line. Properties set
            // later by the caller do not reach this instance.
            this.offlineLicenseActivation = new OfflineLicenseActivation(this.FeatureName, this.FeatureVersion, this.BaseProductName, this.BaseProductVersion, this.ActivationId);

            // Any action type other than Activate or Deactivate leaves the title, content and both
            // buttons at their defaults, so the dialog shows with both buttons collapsed.
            if (actionType == ActionType.ActivateNew)
            {
                this.Title = Resource.SAM_ActivateOfflineDialogTitle;
                this.DialogContent = Resource.SAM_ActivateOfflineLicenseDialogContent;
                this.OfflineDialogContent = string.Empty;
                this.ActivateButtonVisibility = Visibility.Visible;
            }
            else if (actionType == ActionType.Deactivate)
            {
                this.Title = Resource.SAM_WindowTitleForDeactivateOffline;
                this.DialogContent = Resource.SAM_DeactivateOfflineDialogContent;
                // GetFeaturesAndVersion reads DeactivationStatus, so this line must stay after
                // DeactivationStatus is assigned above.
                this.OfflineDialogContent = string.Format(TranslationSource.Instance["SAM_DeactivateOnlineDialogContent1"], this.GetFeaturesAndVersion());
                this.DeactivateButtonVisibility = Visibility.Visible;
            }

            // The handler event is still unsubscribed at this point, so the value passed is null
            // unless AddEvent reads the event later.
            SwmEventPublisher<object>.AddEvent("MachineTagEvent", this.RefreshMachineTagEventHandler);
        }

        /// <summary>
        /// RefreshMachineTagEventHandler.
        /// </summary>
        public event SwmEventHandler<object> RefreshMachineTagEventHandler;

        /// <summary>
        /// Event is raised after clicking on Cancel.
        /// </summary>
        public static event EventHandler RollbackDataGridRowSelection;

        /// <summary>
        /// Gets or sets the action type.
        /// </summary>
        public ActionType ActionType
        {
            get
            {
                return this.actionType;
            }

            set
            {
                this.actionType = value;
                this.OnPropertyChanged("ActionType");
            }
        }

        /// <summary>
        /// Gets or sets the deactivationStatus.
        /// </summary>
        public DeactivateModel DeactivationStatus
        {
            get
            {
                return this.deactivationStatus;
            }

            set
            {
                this.deactivationStatus = value;
                this.OnPropertyChanged("DeactivationStatus");
            }
        }

        /// <summary>
        /// Gets or sets the activate button visibility property.
        /// </summary>
        public Visibility ActivateButtonVisibility
        {
            get
            {
                return this.activateButtonVisibility;
            }

            set
            {
                this.activateButtonVisibility = value;
                this.OnPropertyChanged("ActivateButtonVisibility");
            }
        }

        /// <summary>
        /// Gets or sets the variable which holds activate offline command
        /// injected to the button.
        /// </summary>
        public ICommand ActivateOfflineCommand { get; set; }

        /// <summary>
        /// Gets or sets the ActivationId.
        /// </summary>
        public string ActivationId { get; set; }

        /// <summary>
        /// Gets or sets the close dialog on completion action.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Gets the close offline licensing dialog command.
        /// </summary>
        public ICommand CloseOfflineLicensingDialogCommand { get; private set; }

        /// <summary>
        /// Gets or sets the deactivate button visibility property.
        /// </summary>
        public Visibility DeactivateButtonVisibility
        {
            get
            {
                return this.deactivateButtonVisibility;
            }

            set
            {
                this.deactivateButtonVisibility = value;
                this.OnPropertyChanged("DeactivateButtonVisibility");
            }
        }

        /// <summary>
        /// Gets or sets the variable which holds deactivate offline command
        /// injected to the button.
        /// </summary>
        public ICommand DeactivateOfflineCommand { get; set; }

        /// <summary>
        /// Gets or sets the content of offline licensing dialog.
        /// </summary>
        public string DialogContent
        {
            get
            {
                return this.dialogContent;
            }

            set
            {
                this.dialogContent = value;
                this.OnPropertyChanged("DialogContent");
            }
        }

        /// <summary>
        /// Gets or sets the display feature name.
        /// </summary>
        public string DisplayFeatureName
        {
            get
            {
                return this.displayFeatureName;
            }

            set
            {
                this.displayFeatureName = value;
                this.OnPropertyChanged("DisplayFeatureName");
            }
        }

        /// <summary>
        /// Gets or sets the feature name.
        /// </summary>
        public string FeatureName
        {
            get
            {
                return this.featureName;
            }

            set
            {
                this.featureName = value;
                this.OnPropertyChanged("FeatureName");
            }
        }

        /// <summary>
        /// Gets or sets the feature version.
        /// </summary>
        public string FeatureVersion { get; set; }

        /// <summary>
        /// Gets or sets the base product name.
        /// </summary>
        public string BaseProductName { get; set; }

        /// <summary>
        /// Gets or sets the base product version.
        /// </summary>
        public string BaseProductVersion { get; set; }

        /// <summary>
        /// Gets or sets the list of license file paths.
        /// </summary>
        public IEnumerable<string> LicenseFilesPath
        {
            get
            {
                return this.licenseFilesPath;
            }

            set
            {
                this.licenseFilesPath = value;
                // Picking new files clears any earlier path error, so a stale message never stays
                // next to a new selection.
                this.LicenseFilePathValidationMessage = string.Empty;
                this.OnPropertyChanged("LicenseFilesPath");
            }
        }

        /// <summary>
        /// Gets or sets the collection of MultipleSelectedFilePathDetail.
        /// </summary>
        public ObservableCollection<MultipleSelectedFilePathDetails> LicenseFilePathCollection
        {
            get
            {
                return this.licenseFilePathCollection;
            }

            set
            {
                this.licenseFilePathCollection = value;
                // Setting the collection to null, as OfflineOptionClicked does, also clears the
                // path message.
                this.LicenseFilePathValidationMessage = string.Empty;
                this.OnPropertyChanged("LicenseFilePathCollection");
            }
        }

        /// <summary>
        /// Gets or sets the license file path validation message.
        /// </summary>
        public string LicenseFilePathValidationMessage
        {
            get
            {
                return this.licenseFilePathValidationMessage;
            }

            set
            {
                this.licenseFilePathValidationMessage = value;
                this.OnPropertyChanged("LicenseFilePathValidationMessage");
            }
        }

        /// <summary>
        /// Gets or sets the license string.
        /// </summary>
        public string LicenseString
        {
            get
            {
                return this.licenseString;
            }

            set
            {
                this.licenseString = value;
                // Editing the pasted text clears its validation message. ActivateFeatureOffline
                // sets the message after assigning the text, so a message set there stays visible.
                this.LicenseStringValidationMessage = string.Empty;
                this.OnPropertyChanged("LicenseString");
            }
        }

        /// <summary>
        /// Gets or sets the license string validation message.
        /// </summary>
        public string LicenseStringValidationMessage
        {
            get
            {
                return this.licenseStringValidationMessage;
            }

            set
            {
                this.licenseStringValidationMessage = value;
                this.OnPropertyChanged("LicenseStringValidationMessage");
            }
        }

        /// <summary>
        /// Gets or sets the licensing portal address.
        /// </summary>
        public string LicensingPortalAddress
        {
            get
            {
                return this.licensingPortalAddress;
            }

            set
            {
                this.licensingPortalAddress = value;
                this.OnPropertyChanged("LicensingPortalAddress");
            }
        }

        /// <summary>
        /// Gets or sets the offline dialog content.
        /// </summary>
        public string OfflineDialogContent
        {
            get
            {
                return this.offlineDialogContent;
            }

            set
            {
                this.offlineDialogContent = value;
                this.OnPropertyChanged("OfflineDialogContent");
            }
        }

        /// <summary>
        /// Gets or sets the command to identify the selected option.
        /// </summary>
        public ICommand OfflineOptionClickedCommand { get; set; }

        /// <summary>
        /// Gets or sets the command which is executed after clicking on open file dialog button.
        /// </summary>
        public ICommand OpenLicenseFileDialogCommand { get; set; }

        /// <summary>
        /// Gets or sets the selected offline option.
        /// </summary>
        public OfflineOption SelectedOfflineOption
        {
            get
            {
                return this.selectedOfflineOption;
            }

            set
            {
                this.selectedOfflineOption = value;
                this.OnPropertyChanged("SelectedOfflineOption");
            }
        }

        /// <summary>
        /// Gets or sets the title of offline license dialog.
        /// </summary>
        public string Title
        {
            get
            {
                return this.title;
            }

            set
            {
                this.title = value;
                this.OnPropertyChanged("Title");
            }
        }

        /// <summary>
        /// Gets or sets the activation message visibility.
        /// </summary>
        public Visibility ActivationInProgressMessageVisibility
        {
            get
            {
                return this.activationInProgressMessageVisibility;
            }

            set
            {
                this.activationInProgressMessageVisibility = value;
                this.OnPropertyChanged("ActivationInProgressMessageVisibility");
            }
        }

        /// <summary>
        /// Returns string of features and version.
        /// </summary>
        /// <returns>Returns string features and versions.</returns>
        private string GetFeaturesAndVersion()
        {
            // Builds "Name Version, Name Version" from the features in DeactivationStatus. For
            // example, features A 1.0 and B 2.0 give "A 1.0, B 2.0".
            string eventCodes = string.Empty;

            if (this.DeactivationStatus != null)
            {
                foreach (var feature in this.DeactivationStatus.Features)
                {
                    eventCodes = eventCodes + feature.Name + " " + feature.Version + ", ";
                }
            }

            // Removes the trailing ", " that the loop leaves after the last feature. With no
            // features the string is empty and this step is skipped, so Remove never gets a
            // negative index.
            if (eventCodes.Length >= 2)
            {
                eventCodes = eventCodes.Remove(eventCodes.Length - 2);
            }

            return eventCodes;
        }

        /// <summary>
        /// Handles offline activation.
        /// </summary>
        /// <param name="sender">Passed reference parameter.</param>
        private void ActivateFeatureOffline(object sender)
        {
            // Activation validation is delegated to offlineLicenseActivation, while deactivation
            // uses this class's own ValidateInput, so the length limits for each path are enforced
            // in different places.
            var validateFileContent = this.offlineLicenseActivation.ValidateInput(Model.ActionType.ActivateNew, out var fileContent, this.SelectedOfflineOption, this.LicenseFilesPath, this.LicenseString);

            if (validateFileContent)
            {
                this.ActivationInProgressMessageVisibility = Visibility.Visible;
                // Forces a render so the in-progress message appears before ActivateOffline blocks
                // the UI thread.
                UiHelper.ForceRefreshUI();
                this.offlineLicenseActivation.ActivateOffline(fileContent);
                this.ActivationInProgressMessageVisibility = Visibility.Collapsed;

                // The dialog closes after every ActivateOffline call that returns. Any result
                // shown to the user is not set by this view model.
                this.CloseDialogBox.Invoke();
                AdornSetter.RemoveDisabledLook();
            }
            else
            {
                // On failure the messages are copied from the activation helper because the view
                // binds to this view model's properties, not to the helper's.
                this.LicenseStringValidationMessage = this.offlineLicenseActivation.LicenseStringValidationMessage;
                this.LicenseFilePathValidationMessage = this.offlineLicenseActivation.LicenseFilePathValidationMessage;
            }
        }

        /// <summary>
        /// Closes the offline licensing dialog.
        /// </summary>
        /// <param name="sender">Passed reference parameter.</param>
        private void CloseOfflineLicensingDialog(object sender)
        {
            this.CloseDialogBox.Invoke();
            AdornSetter.RemoveDisabledLook();
            // This is a static event, so every subscriber is notified no matter which dialog
            // instance is cancelled.
            if (RollbackDataGridRowSelection != null)
            {
                RollbackDataGridRowSelection.Invoke(this, null);
            }
        }

        /// <summary>
        /// Handles offline deactivation.
        /// </summary>
        /// <param name="sender">Passed reference parameter.</param>
        private void DeactivateFeatureOffline(object sender)
        {
            var validateFileContent = this.ValidateInput(Model.ActionType.Deactivate, out var fileContent);
            if (validateFileContent)
            {
                // Deactivation opens the file dialog with single select, but a pasted string or a
                // single file both give one item here. Each item runs its own full deactivation
                // and status dialog.
                foreach (var item in fileContent)
                {
                    this.DeactivateOffline(item);
                }
            }
        }

        /// <summary>
        /// Handles offline deactivation.
        /// </summary>
        /// <param name="licenseDeactivationFileContents">License file contents.</param>
        private void DeactivateOffline(string licenseDeactivationFileContents)
        {
            UiHelper.SetBusyState();

            var deactivationFilePath = string.Empty;

            try
            {
                // Only BaseProductName goes into the request; BaseProductVersion is not sent.
                DeactivateOfflineRequest request = new DeactivateOfflineRequest() { ActivationId = this.ActivationId, FeatureName = this.FeatureName, FeatureVersion = this.FeatureVersion, DeactivationContent = licenseDeactivationFileContents, BaseProductName = this.BaseProductName };
                DeactivateOfflineResponse response = this.licenseManager.DeactivateOfflineApplyPermission(request);
                // Success is marked as soon as the call returns without throwing. The response is
                // only checked for a release file path.
                this.DeactivationStatus.Status = Resource.SAM_GraceResponseListDialog_Success;
                if (!string.IsNullOrWhiteSpace(response.FilePath))
                {
                    deactivationFilePath = response.FilePath;
                }
            }
            catch (Exception exception)
            {
                // The system ID and machine tag are fetched again inside the catch block only so
                // they can be logged. If either call throws, that exception leaves the catch
                // block, but the finally block still runs.
                var systemId = new LicensingManager().GetSystemId().SystemId;
                var machineTagDto = new LicensingManager().GetMachineTag(new GetMachineTagRequest());
                var machineTag = machineTagDto.MachineTag;

                // The service reports failures as a numeric code in the exception message. The
                // branches below only change which log text is written; the message shown to the
                // user comes from the shared lookup below.
                if (exception.Message == "203")
                {
                    LogWriter.Info("OfflineLicensingDialogViewModel.DeactivateOffline", "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Generation of release file failed. Please contact support team for resolution.", this.ActivationId, systemId, machineTag, this.FeatureName, this.FeatureVersion, exception.Message, "DeactivateOfflineApplyPermission");

                    var title = Resource.SAM_LICENSERELEASEFILE_CREATE_FAILED_TITLE;
                }
                else if (exception.Message == "112")
                {
                    LogWriter.Info("OfflineLicensingDialogViewModel.DeactivateOffline", "Exception occurred on CLC call, response code {0} received for {1}. Info: Uploaded file is not a license deactivation file or is corrupt. Please upload valid license deactivation file.", exception.Message, "DeactivateOfflineApplyPermission");

                    var title = Resource.SAM_OnlineDeactivationNotificationDialogTitle;
                }
                else if (exception.Message == "113")
                {
                    LogWriter.Info("OfflineLicensingDialogViewModel.DeactivateOffline", "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Feature Name or Version is Mismatched.", this.ActivationId, systemId, machineTag, this.FeatureName, this.FeatureVersion, exception.Message, "DeactivateOfflineApplyPermission");

                    var title = Resource.SAM_OnlineDeactivationNotificationDialogTitle;
                }
                else if (exception.Message == "117")
                {
                    LogWriter.Info("OfflineLicensingDialogViewModel.DeactivateOffline", "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : The license deactivation file or string provided is for different Feature name and Version. Please deactivate the latest or top license before attempting to deactivate older license activations.", this.ActivationId, systemId, machineTag, this.FeatureName, this.FeatureVersion, exception.Message, "DeactivateOfflineApplyPermission");

                    var title = Resource.SAM_OnlineDeactivationNotificationDialogTitle;
                }
                else if ((exception.Message == "107") || (exception.Message == "101"))
                {
                    LogWriter.Info("OfflineLicensingDialogViewModel.DeactivateOffline", "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : The license deactivation file for different System ID. Please ensure that you are deactivating the license on the correct machine.", this.ActivationId, systemId, machineTag, this.FeatureName, this.FeatureVersion, exception.Message, "DeactivateOfflineApplyPermission");

                    var title = Resource.SAM_OnlineDeactivationNotificationDialogTitle;
                }
                else
                {
                    LogWriter.Info("OfflineLicensingDialogViewModel.DeactivateOffline", "Exception occurred on CLC call, response code {5} received for {6}. Info: {0} : {1} : {2} : {3} : {4} : Deactivation failed due to some technical error. Please contact support team for resolution.", this.ActivationId, systemId, machineTag, this.FeatureName, this.FeatureVersion, exception.Message, "DeactivateOfflineApplyPermission");

                    var title = Resource.SAM_OnlineDeactivationNotificationDialogTitle;
                }

                // The user-facing text comes from UserNotification for the same code, with the
                // display feature name filled into its placeholder. Writing the field directly
                // skips the DialogContent change notification.
                this.dialogContent = string.Format(UserNotification.GetNotification(exception.Message, false), this.DisplayFeatureName);
                this.DeactivationStatus.Status = Resource.SAM_GraceResponseListDialog_UnSuccess;
                this.DeactivationStatus.Error = this.dialogContent.ToString();
            }
            finally
            {
                // The finally block always shows the status dialog and closes this one, whether
                // the call succeeded or failed. deactivationFilePath stays empty unless the
                // service returned a non-blank path.
                var deactivateOfflineStatusDialog = new DeactivateOfflineStatusDialog(this.DeactivationStatus, deactivationFilePath);
                deactivateOfflineStatusDialog.ShowDialog();
                this.CloseDialogBox.Invoke();
            }
        }

        /// <summary>
        /// Initializes command instance and their command handlers.
        /// </summary>
        private void InitializeBaseCommand()
        {
            this.CloseOfflineLicensingDialogCommand = new BaseCommand(this.CloseOfflineLicensingDialog);
            this.ActivateOfflineCommand = new BaseCommand(this.ActivateFeatureOffline);
            this.DeactivateOfflineCommand = new BaseCommand(this.DeactivateFeatureOffline);
            this.OfflineOptionClickedCommand = new BaseCommand(this.OfflineOptionClicked);
            this.OpenLicenseFileDialogCommand = new BaseCommand(this.OpenLicenseFileDialog);
        }

        /// <summary>
        /// Handles click event of offline options.
        /// </summary>
        /// <param name="selectedOptionName">Name of the selected option.</param>
        private void OfflineOptionClicked(object selectedOptionName)
        {
            // The command parameter must be an OfflineOption. Any other type throws
            // InvalidCastException before the switch is reached.
            this.SelectedOfflineOption = (OfflineOption)selectedOptionName;

            switch (this.SelectedOfflineOption)
            {
                case OfflineOption.LicenseFile:
                    {
                        this.LicenseString = string.Empty;
                        this.LicenseStringValidationMessage = string.Empty;
                        break;
                    }

                case OfflineOption.LicenseString:
                    {
                        // Switching to string input drops any chosen files, so validation never
                        // mixes the two sources.
                        this.LicenseFilesPath = null;
                        this.LicenseFilePathCollection = null;
                        this.LicenseFilePathValidationMessage = string.Empty;
                        break;
                    }

                default:
                    {
                        throw new ArgumentOutOfRangeException("selectedOptionName", selectedOptionName, null);
                    }
            }
        }

        /// <summary>
        /// Displays open file dialog of offline licensing dialog.
        /// </summary>
        /// <param name="sender">Passed reference parameter.</param>
        private void OpenLicenseFileDialog(object sender)
        {
            // The parent window is dimmed while the modal file picker is open, and restored below
            // whether or not files were picked.
            AdornSetter.ApplyDisabledLook();
            string supportedFormat = "License Text file(s) (*.txt)|*.txt|License Archive file(s) (*.zip)|*.zip|License Rar file(s) (*.rar)|*.rar|License 7z file(s) (*.7z)|*.7z|License gz file(s) (*.gz)|*.gz|All file(s) (*.*)|*.*";
            var fileDialog = new OpenFileDialog
            {
                Filter = supportedFormat,
                Multiselect = (this.actionType.Equals(Model.ActionType.Deactivate) ? false : true)
            };
            var result = fileDialog.ShowDialog();
            if (result == true)
            {
                ObservableCollection<MultipleSelectedFilePathDetails> licenseFilenameCollectionView = new ObservableCollection<MultipleSelectedFilePathDetails>();
                this.LicenseFilesPath = fileDialog.FileNames;
                int index = 0;
                // The index is incremented inside the Add call, after ElementAt has read it, so
                // each entry gets a 1-based position. For example, three files are numbered 1, 2
                // and 3.
                while (index < this.LicenseFilesPath.Count())
                {
                    licenseFilenameCollectionView.Add(new MultipleSelectedFilePathDetails(this.LicenseFilesPath.ElementAt(index), Path.GetExtension(this.LicenseFilesPath.ElementAt(index)), ++index));
                }

                this.LicenseFilePathCollection = licenseFilenameCollectionView;
            }

            AdornSetter.RemoveDisabledLook();
        }

        /// <summary>
        /// Validates the offline license input.
        /// </summary>
        /// <param name="actionName">The action can be activate or deactivate.</param>
        /// <param name="fileContent">Holds content of license file.</param>
        /// <returns>>ReturnsTrue if input is valid else False.</returns>
        private bool ValidateInput(ActionType actionName, out IEnumerable<string> fileContent)
        {
            fileContent = null;
            List<string> fileContents = new List<string>();
            // The flag is reset on every call, so a failed validation never leaves the
            // multiple-file state from an earlier run.
            this.isMultipleActivation = false;

            if (this.SelectedOfflineOption == OfflineOption.LicenseFile)
            {
                if (this.LicenseFilesPath == null)
                {
                    this.LicenseFilePathValidationMessage = Resource.SAM_ValidationMsgFilePathBlank;
                    return false;
                }

                this.isMultipleActivation = this.LicenseFilesPath.Count() > 1;

                // Only the first path is checked for existence here. A later missing file throws
                // in ReadAllText and is reported through the catch block below.
                if (!File.Exists(this.LicenseFilesPath.ToArray()[0]))
                {
                    this.LicenseFilePathValidationMessage = Resource.SAM_ValidationMsgFilePathInvalid;
                    return false;
                }

                try
                {
                    foreach (var filePath in this.LicenseFilesPath)
                    {
                        var licenseFileContents = File.ReadAllText(filePath);

                        // The trimmed content must be at least 150 characters. The upper limit is
                        // 5000 for ActivateNew and 15000 otherwise; for example, a 6000-character
                        // file passes deactivation but fails activation. A file that is too short
                        // or too long shows a modal error instead of an inline message.
                        if (string.IsNullOrEmpty(licenseFileContents) || licenseFileContents.Trim().Length < 150 || licenseFileContents.Trim().Length > (actionName.Equals(ActionType.ActivateNew) ? 5000 : 15000))
                        {
                            var message = actionName.Equals(ActionType.ActivateNew) ? Resource.SAM_ValidationMsgActivateionFileReadError : Resource.SAM_ValidationMsgInvalidDectivationFileContent;
                            var notificationDialog = new NotificationDialog(actionName.Equals(ActionType.ActivateNew) ? Resource.SAM_WindowTitleForActivationError : Resource.SAM_OnlineDeactivationNotificationDialogTitle, message, UiHelper.DialogType.Error);
                            notificationDialog.ShowMessage();
                            return false;
                        }

                        fileContents.Add(licenseFileContents);
                    }
                }
                catch (Exception exception)
                {
                    LogWriter.Trace("OfflineLicensingDialogViewModel.ValidateInput", exception.Message);
                    var message = actionName.Equals(ActionType.ActivateNew) ? Resource.SAM_ValidationMsgActivateionFileReadError : Resource.SAM_ValidationMsgDeactivationFileReadError;
                    var notificationDialog = new NotificationDialog(actionName.Equals(ActionType.ActivateNew) ? Resource.SAM_WindowTitleForActivationError : Resource.SAM_OnlineDeactivationNotificationDialogTitle, message, UiHelper.DialogType.Error);
                    notificationDialog.ShowMessage();
                    return false;
                }
            }
            else if (this.SelectedOfflineOption == OfflineOption.LicenseString)
            {
                if (string.IsNullOrWhiteSpace(this.LicenseString))
                {
                    this.LicenseStringValidationMessage = Resource.SAM_ValidationMsgStringBlank;
                    return false;
                }

                // The same limits apply to pasted text as to files, but here the result is shown
                // as an inline message rather than a dialog.
                if ((this.LicenseString.Trim().Length < 150) || (this.LicenseString.Trim().Length > (actionName.Equals(ActionType.ActivateNew) ? 5000 : 15000)))
                {
                    this.LicenseStringValidationMessage = Resource.SAM_ValidationMsgStringInvalid;
                    return false;
                }

                // Pasted text is passed on trimmed, while file contents are passed on untrimmed.
                fileContents.Add(this.LicenseString.Trim());
            }

            // If the option is neither file nor string, this still returns true with an empty
            // list, so the caller does nothing.
            fileContent = fileContents.AsEnumerable<string>();
            return true;
        }
    }
}
