using System;
using System.Windows.Input;

using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;
using Evvedor.Ui.View;
using Evvedor.Ui.AdornDecorator;

namespace Evvedor.Ui.ViewModel
{
    public class ActivationDialogViewModel : ViewModelBase
    {
        private readonly ICommand closeActivationDialogCommand;

        /// <summary>
        /// License Manager field
        /// </summary>
        private readonly ILicenseManager licenseManager;

        /// <summary>
        /// Offline Activation command field
        /// </summary>
        private readonly ICommand offlineProductActivationCommand;

        /// <summary>
        /// Online Activate command field
        /// </summary>
        private readonly ICommand onlineProductActivationCommand;

        /// <summary>
        /// Feature Display Name field
        /// </summary>
        private string displayName;

        /// <summary>
        /// FeatureName field
        /// </summary>
        private string featureName;

        /// <summary>
        /// Content of the online activation dialog
        /// </summary>
        private string onlineActivationDialogContent;

        /// <summary>
        /// Initializes a new instance of the ActivationDialogViewModel class.
        /// </summary>
        public ActivationDialogViewModel()
        {
            // Each instance creates its own LicensingManager and does not receive one from
            // outside.
            licenseManager = new LicensingManager();
            closeActivationDialogCommand = new BaseCommand(CloseActivationDialog);
            onlineProductActivationCommand = new BaseCommand(ActivateProductByProductKey);
            offlineProductActivationCommand = new BaseCommand(OpenActivateOfflineDialog);
        }

        /// <summary>
        /// Getter for close Activation Dialog command
        /// </summary>
        public ICommand CloseActivationDialogCommand
        {
            get { return closeActivationDialogCommand; }
        }

        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Gets a value indicating whether Online licensing is enabled
        /// </summary>
        public bool IsOnlineLicensingEnabled
        {
            get
            {
                // Read from UserProfile on every get. No change notification is raised, so
                // bindings only see the value at the time they read it.
                return UserProfile.IsOnlineLicensingEnabled;
            }
        }

        /// <summary>
        /// Getter and setter for Display Feature name
        /// </summary>
        public string DisplayFeatureName
        {
            set
            {
                displayName = value;
                OnPropertyChanged("DisplayFeatureName");
                // Setting the display name also rebuilds the online dialog text. A null, empty or
                // whitespace name falls back to the generic product name, so the text never has a
                // blank in it.
                OnlineActivationDialogContent = string.Format(Resource.SAM_ActivateProductDialogContent1, !string.IsNullOrWhiteSpace(value) ? value : Resource.SAM_GenericProductName_AddLicenseButton);
            }

            get
            {
                return displayName;
            }
        }

        public string FeatureName
        {
            set
            {
                featureName = value;
                OnPropertyChanged("FeatureName");
            }

            get
            {
                return featureName;
            }
        }

        public string FeatureVersion { get; set; }

        public string BaseProductName { get; set; }

        public string BaseProductVersion { get; set; }

        public string BaseProductDisplayName { get; set; }

        public bool IsBaseProductAction { get; set; }

        /// <summary>
        /// Getter for offline activation commmand
        /// </summary>
        public ICommand OfflineProductActivationCommand
        {
            get { return offlineProductActivationCommand; }
        }

        /// <summary>
        /// Getter and setter for online content
        /// </summary>
        public string OnlineActivationDialogContent
        {
            get
            {
                return onlineActivationDialogContent;
            }

            set
            {
                onlineActivationDialogContent = value;
                OnPropertyChanged("OnlineActivationDialogContent");
            }
        }

        /// <summary>
        /// Getter for Online activation commmand
        /// </summary>
        public ICommand OnlineProductActivationCommand
        {
            get { return onlineProductActivationCommand; }
        }

        /// <summary>
        /// Raised to roll back the data grid row selection
        /// </summary>
        public static event EventHandler RollbackDataGridRowSelection;

        /// <summary>
        /// Method to activate the product online by product key
        /// </summary>
        /// <param name="sender">sender object</param>
        private void ActivateProductByProductKey(object sender)
        {
            // Repeats the whole connection check and dialog flow for as long as
            // UiHelper.HandleException returns true for a caught exception. Any pass that throws
            // nothing ends the loop.
            bool isExceptionOccured;
            do
            {
                // Reset on every pass so that a retry which succeeds does not loop again.
                isExceptionOccured = false;
                // The busy state is set again on each attempt.
                UiHelper.SetBusyState();
                try
                {
                    // Check for connectivity
                    if (licenseManager.GetConnectionStatus(UserProfile.ProxyCredential).ConnectionStatus != 200)
                    {
                        // Display connection errorwindow
                        NotificationDialog connectionErrorWindow = new NotificationDialog(
                        Resource.SAM_WindowTitleForConnectionError,
                        Resource.SAM_Connection_Error_Message,
                        UiHelper.DialogType.Error);
                        connectionErrorWindow.ShowMessage();
                        // A connection status other than 1 shows the error and leaves the do loop
                        // at once, with no retry. Only exceptions lead to another attempt.
                        break;
                    }

                    // CloseDialogBox must be assigned before any command runs. If it is null here,
                    // the NullReferenceException is caught below and handled like a licensing
                    // error, so it may be retried.
                    CloseDialogBox();

                    // Create and display the product key dialog
                    OnlineActivateDialog onlineActivateDialog = new OnlineActivateDialog(
                        FeatureName,
                        FeatureVersion,
                        DisplayFeatureName,
                        BaseProductName,
                        BaseProductVersion,
                        IsBaseProductAction,
                        BaseProductDisplayName);
                    onlineActivateDialog.ShowDialog();
                }
                catch (Exception exception)
                {
                    // The exception message is logged in the slot for the response code, and the
                    // call name is fixed to GetConnectionStatus, even when the exception came from
                    // opening the dialog.
                    LogWriter.Info("ActivationDialogViewModel.ActivateProductByProductKey", "Exception occurred on CLC call, response code {0} received for {1}.", exception.Message, "GetConnectionStatus");
                    // A true result asks for another attempt. False ends the method without
                    // further notice.
                    isExceptionOccured = UiHelper.HandleException(exception.Message);
                }
            }
            while (isExceptionOccured);
        }

        /// <summary>
        /// Method to close the activation dialog
        /// </summary>
        /// <param name="sender">senfer object</param>
        private void CloseActivationDialog(object sender)
        {
            // Unlike the online path, this call is not wrapped in try, so a null CloseDialogBox
            // throws to the command caller.
            CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
            // The null check skips raising the event when no handler is attached.
            if (RollbackDataGridRowSelection != null)
            {
                // The event is static, so every handler attached from any instance gets it. The
                // sender is this instance, and the event args are always null.
                RollbackDataGridRowSelection(this, null);
            }
        }

        /// <summary>
        /// Method to activate offline
        /// </summary>
        /// <param name="sender">sender object</param>
        private void OpenActivateOfflineDialog(object sender)
        {
            CloseDialogBox();
            // Only the base product name and version reach the offline dialog. The feature name,
            // version and display name are not passed on.
            DeactivateModel activateModel = new DeactivateModel()
            {
                BaseProductName = BaseProductName,
                BaseProductVersion = BaseProductVersion
            };
            OfflineLicensingDialog offlineActivation = new OfflineLicensingDialog(ActionType.ActivateNew, activateModel);
            offlineActivation.ShowDialog();
        }
    }
}
