namespace Evvedor.Ui.ViewModel
{
    using System;
    using System.Collections.Generic;
    using System.Text.RegularExpressions;
    using System.Windows;
    using System.Windows.Input;

    using Evvedor.Common.Configuration;
    using Evvedor.Common.Dto.Services.DataContracts;
    using Evvedor.Common.Dto.Services.DataContracts.CommonCompanionContracts;
    using Evvedor.Common.Dto.Services.ServiceContracts;
    using Evvedor.Ui.AdornDecorator;
    using Evvedor.Ui.Common;
    using Evvedor.Ui.Common.Instances;
    using Evvedor.Ui.Events;
    using Evvedor.Ui.ExternalInterface.MLDA.Impl;
    using Evvedor.Ui.Properties;
    using Evvedor.Ui.View;

    /// <summary>
    /// View model class for OnlineActivationDialog.
    /// </summary>
    public class OnlineActivateDialogViewModel : ViewModelBase
    {
        /// <summary>
        /// Instance of the command which helps in closing the popup.
        /// </summary>
        private readonly ICommand closeOnlineActivationDialogCommand;

        /// <summary>
        /// Instance of the command which helps in validating the product.
        /// </summary>
        private readonly ICommand validateProductCommand;

        /// <summary>
        /// Proxy instance of LicenseActivationManager.
        /// </summary>
        private readonly ILicenseManager licenseManager;

        /// <summary>
        /// Dialog content message.
        /// </summary>
        private string onlineActivationDialogContent;

        /// <summary>
        /// Tracks the product key.
        /// </summary>
        private string productKey = string.Empty;

        /// <summary>
        /// Tracks the feature version.
        /// </summary>
        private string featureVersion;

        /// <summary>
        /// Tracks the feature name.
        /// </summary>
        private string featureName;

        /// <summary>
        /// Backing store for display feature name.
        /// </summary>
        private string displayFeatureName;

        /// <summary>
        /// Validation message.
        /// </summary>
        private string validationMessage;

        /// <summary>
        /// Initializes a new instance of the <see cref="OnlineActivateDialogViewModel"/> class.
        /// </summary>
        public OnlineActivateDialogViewModel()
        {
            this.licenseManager = new LicensingManager();
            this.closeOnlineActivationDialogCommand = new BaseCommand(this.CloseOnlineActivationDialog);
            // RefreshMachineTagEventHandler has no subscribers at this point, so the value passed
            // is null unless AddEvent reads the event later.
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
        /// Gets or sets the close dialog on completion action.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Gets the command to close the pop-up.
        /// </summary>
        public ICommand CloseOnlineActivationDialogCommand
        {
            get
            {
                return this.closeOnlineActivationDialogCommand;
            }
        }

        /// <summary>
        /// Gets or sets the content of online activation dialog.
        /// </summary>
        public string OnlineActivationDialogContent
        {
            get
            {
                return this.onlineActivationDialogContent;
            }

            set
            {
                this.onlineActivationDialogContent = value;
                this.OnPropertyChanged("OnlineActivationDialogContent");
            }
        }

        /// <summary>
        /// Gets or sets the product key.
        /// </summary>
        public string ProductKey
        {
            get
            {
                return this.productKey;
            }

            set
            {
                this.productKey = value;
                // Only hex digits and hyphens are accepted while typing. A full GUID check happens
                // in ValidateProductKey.
                var pattern = new Regex("^[a-fA-F0-9\\-]*$");
                if (string.IsNullOrEmpty(value) || pattern.IsMatch(value))
                {
                    this.ValidationMessage = string.Empty;
                }
                else
                {
                    this.ValidationMessage = Resource.SAM_ProductKey_Invalid_Message;
                }
                this.OnPropertyChanged("ProductKey");
            }
        }

        /// <summary>
        /// Gets or sets the version of feature.
        /// </summary>
        public string FeatureVersion
        {
            get
            {
                return this.featureVersion;
            }

            set
            {
                this.featureVersion = value;
                // This writes the field directly, so no change notification is raised and any
                // message already bound in the view stays until something else refreshes it.
                this.validationMessage = string.Empty;
                this.OnPropertyChanged("FeatureVersion");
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
        /// Gets or sets the base product name.
        /// </summary>
        public string BaseProductName { get; set; }

        /// <summary>
        /// Gets or sets the base product version.
        /// </summary>
        public string BaseProductVersion { get; set; }

        /// <summary>
        /// Gets or sets the base product display name.
        /// </summary>
        public string BaseProductDisplayName { get; set; }

        /// <summary>
        /// Gets or sets the Isbaseproduct.
        /// <remarks>This helps to differentiate whether is a base product action or a feature action.</remarks>
        /// </summary>
        public bool IsBaseProductAction { get; set; }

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
                // Setting the display name also rebuilds the dialog text. A blank name falls back
                // to the generic product name.
                this.OnlineActivationDialogContent = string.Format(Resource.SAM_OnlineActicationDialogContent1, !string.IsNullOrWhiteSpace(value) ? value : Resource.SAM_GenericProductName_AddLicenseButton);
            }
        }

        /// <summary>
        /// Gets or sets the AddLicense validation message.
        /// </summary>
        public string ValidationMessage
        {
            get
            {
                return this.validationMessage;
            }

            set
            {
                this.validationMessage = value;
                this.OnPropertyChanged("ValidationMessage");
            }
        }

        /// <summary>
        /// Proceed Product.
        /// </summary>
        /// <param name="sender">System Array of the product keys to be Added.</param>
        public void ProceedProduct(object sender)
        {
            var exceptionOccured = false;
            // The whole attempt repeats while HandleException returns true for a failure, so a
            // recoverable error retries the connection check and every preview.
            do
            {
                exceptionOccured = false;
                UiHelper.SetBusyState();
                try
                {
                    var connectionResponse = this.licenseManager.GetConnectionStatus(UserProfile.ProxyCredential);

                    if (connectionResponse.ConnectionStatus != (int)ComponentConnectivity.Connected)
                    {
                        var notificationDialog = new NotificationDialog(Resource.SAM_WindowTitleForConnectionError, Resource.SAM_Connection_Error_Message, UiHelper.DialogType.Error);

                        notificationDialog.ShowMessage();
                        // break leaves the do-while loop, so nothing is retried when the service
                        // is not connected.
                        break;
                    }

                    // The sender must be an Array; anything else makes values null, and reading
                    // Length then throws into the outer catch block.
                    Array values = sender as Array;

                    LicensingManager md = new LicensingManager();
                    ActivatePreviewResponse previewResponse = null;

                    List<ActivatePreviewResponse> licensedResponses = new List<ActivatePreviewResponse>();

                    for (var i = 0; i < values.Length; i++)
                    {
                        previewResponse = new ActivatePreviewResponse();
                        previewResponse.ProductKey = values.GetValue(i).ToString();
                        try
                        {
                            previewResponse = md.ProductKeyPreviewDetails(new ActivatePreviewRequest() { ProductKey = values.GetValue(i).ToString(), BaseProductName = this.BaseProductName, BaseProductVersion = this.BaseProductVersion });
                        }
                        catch (Exception ex)
                        {
                            // A failed preview keeps the key and records the numeric code from the
                            // exception message, so one bad key does not stop the rest. A message
                            // that is not numeric makes Convert throw, which skips the whole
                            // batch.
                            previewResponse.ResponseCode = Convert.ToInt32(ex.Message);
                        }

                        licensedResponses.Add(previewResponse);
                    }

                    // This dialog is closed before the results list opens, so a retry after this
                    // point would call CloseDialogBox again.
                    this.CloseDialogBox.Invoke();
                    OnlineActivateProductKeyListDialog onlineProductKeyListDialog = new OnlineActivateProductKeyListDialog(licensedResponses, this.BaseProductDisplayName);

                    onlineProductKeyListDialog.ShowDialog();
                    AdornSetter.RemoveDisabledLook();
                }
                catch (Exception ex)
                {
                    LogWriter.Info("ActivationDialogViewModel.ActivateProductByProductKey", "Exception occurred on CLC call, response code {0} received for {1}.", ex.Message, "GetConnectionStatus");
                    exceptionOccured |= UiHelper.HandleException(ex.Message);
                }
            }
            while (exceptionOccured);
        }

        /// <summary>
        /// Closes the online activation dialog.
        /// </summary>
        /// <param name="sender">Passed reference parameter.</param>
        public void CloseOnlineActivationDialog(object sender)
        {
            this.CloseDialogBox.Invoke();
            AdornSetter.RemoveDisabledLook();
            if (RollbackDataGridRowSelection != null)
            {
                RollbackDataGridRowSelection.Invoke(this, null);
            }
        }

        /// <summary>
        /// ValidateProductKey method is invoked on text box change event.
        /// </summary>
        /// <param name="input">Input ProductKey.</param>
        /// <param name="exist">Check if ProductKey already Exist.</param>
        /// <returns>Returns true if input is valid Product Key else returns false.</returns>
        public bool ValidateProductKey(string input, bool exist)
        {
            this.ValidationMessage = string.Empty;
            // A duplicate key is rejected before any format check.
            if (exist)
            {
                this.ValidationMessage = "Product Key Already Added";
                return false;
            }

            if (string.IsNullOrEmpty(input))
            {
                this.ValidationMessage = Resource.SAM_ProductKey_Blank_Message;
                return false;
            }

            // The key must parse as a GUID, in any of the formats Guid.TryParse accepts.
            if (Guid.TryParse(input, out var guid))
            {
                return true;
            }
            else
            {
                this.ValidationMessage = Resource.SAM_ProductKey_Invalid_Message;
                return false;
            }
        }
    }
}
