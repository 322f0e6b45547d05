/*
 * Shows the product keys that went through an activation preview, activates the ones that passed,
 * and reports the outcome. The constructor turns each preview response into a display row and
 * enables the activate button when any row has code 200. ActivateProduct sends one request per
 * passing key and collects per-feature successes and per-key failures into two field lists. It
 * hands both lists to ActivationMessageHelper with the licensed quantity cache. A failure with
 * code 300 makes HandleException prompt for proxy credentials, and ActivateProduct then repeats
 * the whole pass.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Input;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Model;
using Evvedor.Ui.Utility;
using Mlda = Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.Logging;
using System.Linq;

namespace Evvedor.Ui.ViewModel
{
    using Clc = Evvedor.Ui.ExternalInterface.MLDA;
    using System.Linq;
    using Utility;
   

    public class OnlineActivateProductKeyListDialogViewModel : ViewModelBase
    {

        #region PROPERTIES

        private readonly ICommand activateProductCommand;
        private bool activateButtonStatus;
        private string dialogContent;
        
        // Get the ActivateButton status
        public bool ActivateButtonStatus
        {
            get
            {
                return this.activateButtonStatus;
            }

            set
            {
                this.activateButtonStatus = value;
                this.OnPropertyChanged("ActivateButtonStatus");
            }
        }

        private List<ActivateResponsev4> activateResponse = new List<ActivateResponsev4>();

        private readonly ICommand closeOnlineProductKeyListDialogCommand;
        private readonly ILicenseManager licenseManager ;
        private ObservableCollection<ActivateOnlineProductKeyDetails> addedProductKeys = new ObservableCollection<ActivateOnlineProductKeyDetails>();

        /// <summary>
        /// Gets or sets the AddedProductKeys
        /// </summary>
        public ObservableCollection<ActivateOnlineProductKeyDetails> AddedProductKeys
        {
            get
            {
                return this.addedProductKeys;
            }
            set
            {
                this.addedProductKeys = value;
                this.OnPropertyChanged("AddedProductKeys");
            }
        }
        LicensedQuantityCache licensedQuantityCache;
        /// <summary>
        /// Dictionary obtained from the shared licensed quantity cache in the constructor and
        /// passed unchanged to the message builder.
        /// </summary>
        IDictionary < string, StackableQuantity> cacheData;
        MultipleLicenseActivationState multipleLicenseActivationStates;
        /// <summary>
        /// Successes get one entry per feature in each activation response, and failures get one
        /// entry per key that threw.
        /// </summary>
        List<MultipleLicenseActivateResponse> successLicenseActivateResponses;
        List<MultipleLicenseActivateResponse> unsuccessLicenseActivateResponses;
        /// <summary>
        /// True when more than one key is sent, or when any single activation returns more than one
        /// feature. It selects the list-style success text and is passed to the message builder.
        /// </summary>
        bool isMultipleActivation;
        #endregion

        #region CONSTRUCTOR

        /// <summary>
        /// Initializes a new instance of the OnlineActivateProductKeyListDialogViewModel class.
        /// </summary>
        /// <param name="productKeysList">Product key list.</param>
        public OnlineActivateProductKeyListDialogViewModel(
            List<ActivatePreviewResponse> productKeysList, string baseProductName)
        {
            List<ActivatePreviewResponse> productkeysList = productKeysList;
            // BaseProductName must be set before DisplayProductkeysAdded runs, because the preview
            // error messages are formatted with it.
            this.BaseProductName = baseProductName;
            // The view must assign CloseDialogBox before any command here runs; every close path
            // invokes it without a null check.
            this.licenseManager = new Mlda::LicensingManager();
            this.closeOnlineProductKeyListDialogCommand = new BaseCommand(this.CloseOnlineProductKeyListDialog);
            this.AddedProductKeys = DisplayProductkeysAdded(productkeysList);
            this.activateProductCommand = new BaseCommand(this.ActivateProduct);
            licensedQuantityCache = LicensedQuantityCache.GetInstance();
            cacheData = licensedQuantityCache.GetLicensedQuantityCache();
            multipleLicenseActivationStates = new MultipleLicenseActivationState();
            successLicenseActivateResponses = new List<MultipleLicenseActivateResponse>();
            unsuccessLicenseActivateResponses = new List<MultipleLicenseActivateResponse>();
        }

        #endregion

        #region HELPER METHODS


        /// <summary>
        /// Gets the ActivateProduct command.
        /// </summary>
        public ICommand ActivateProductCommand
        {
            get { return this.activateProductCommand; }
        }

        /// <summary>
        /// Occurs when the close button of the dialog window is clicked.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        /// <summary>
        /// Static, so handlers attached through any instance hear every close. It is raised with
        /// null EventArgs, which handlers must tolerate.
        /// </summary>
        public static event EventHandler RollbackDataGridRowSelection;

        /// <summary>
        /// Occurs when the cancel button of the dialog window is clicked.
        /// </summary>
        public Action CancelDialogBox { get; set; }

        public string BaseProductName { get; set; }

        /// <summary>
        /// Gets the Close Online ProductKey List Dialog command.
        /// </summary>
        public ICommand CloseOnlineProductKeyListDialogCommand
        {
            get { return this.closeOnlineProductKeyListDialogCommand; }
        }

        /// <summary>
        /// Gets the DisplayActivateProducts command.
        /// </summary>
        public ICommand DisplayProductKeysCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Closes the dialog.
        /// </summary>
        /// <param name="sender">Sender object.</param>
        public void CloseOnlineProductKeyListDialog(object sender)
        {
            
            // Closes through the view's action, removes the disabled look, then asks subscribers
            // to undo the data grid row selection.
            CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
            if (RollbackDataGridRowSelection != null)
                RollbackDataGridRowSelection(this, null);
        }
        /// <summary>
        /// Displays Productkeys added in ListView Data Grid
        /// </summary>
        /// <param name="productkeyslist">productkeys Enter in the file</param>
        /// <returns> Observablecollection of product key details</returns>
        private ObservableCollection<ActivateOnlineProductKeyDetails> DisplayProductkeysAdded(List<ActivatePreviewResponse> productkeyslist)
        {
            List<ActivateOnlineProductKeyDetails> activatekeysList = new List<ActivateOnlineProductKeyDetails>();
            ActivateOnlineProductKeyDetails previewKey = null;
            List<Feature> featureNames = new List<Feature>();

            try
            {
                foreach (ActivatePreviewResponse activatepreviewresponse in productkeyslist)
                {
                    previewKey = new ActivateOnlineProductKeyDetails();
                    // Example: a preview with code 200 and features A 1.0 and B 2.0 becomes a row
                    // with no error message, the feature lines "- A  1.0" and "- B  2.0", and
                    // IsBundleLicense true because there are two features.
                    featureNames = new List<Feature>(activatepreviewresponse.Features.Select(a => new Feature { Name = "- " + a.Name + "  " + a.Version }));

                    previewKey.ErrorCode = activatepreviewresponse.ResponseCode;
                    // For any code other than 200, the notification text is looked up by the code
                    // as a string, and BaseProductName fills its first placeholder.
                    previewKey.ErrorMessage = activatepreviewresponse.ResponseCode == 200 ? string.Empty : string.Format(UserNotification.GetNotification(activatepreviewresponse.ResponseCode.ToString(), false), this.BaseProductName);
                    previewKey.ProductKey = activatepreviewresponse.ProductKey;
                    // A null license type gives an empty string; otherwise the translated text for
                    // that value is shown.
                    previewKey.LicenseType = activatepreviewresponse.LicenseType != null ? TranslationSource.Instance[activatepreviewresponse.LicenseType] : string.Empty;
                    previewKey.Features = new ObservableCollection<Feature>(featureNames);
                    previewKey.IsBundleLicense = featureNames.Count > 1;
                    activatekeysList.Add(previewKey);
                }
            }
            catch (Exception exception)
            {
                LogWriter.Info("LicenseHistoryDialogViewModel.GetLicenseHistory", "Exception occurred on CLC call, response code {0} received for {1}.", exception.Message, "ReadLicenseHistory");
                this.AddedProductKeys = new ObservableCollection<ActivateOnlineProductKeyDetails>();
                // Any exception stops the loop, and this error dialog shows the notification keyed
                // by the exception message. Rows built before the failure are still returned
                // below.
                var dialog = new View.NotificationDialog(Properties.Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(exception.Message, false), UiHelper.DialogType.Error);
                dialog.ShowMessage();
            }

            // Example: preview codes 200 and 101 enable the button; all non-200 codes, or no rows
            // at all, leave it disabled.
            this.ActivateButtonStatus = activatekeysList.Any(x => x.ErrorCode.Equals(200));

            return new ObservableCollection<ActivateOnlineProductKeyDetails>(activatekeysList);
        }


        /// <summary>
        /// Activates the product keys that passed the preview, retrying after proxy credentials were requested.
        /// </summary>
        public void ActivateProduct(object sender)
        {
            bool isProxyError;
            do
            {
                // Recomputed on every pass, so only keys whose preview returned 200 are sent.
                List<string> productkeysList = this.AddedProductKeys.Where(x => x.ErrorCode == 200).Select(x => x.ProductKey).ToList();

                // Reset on each pass. It becomes true only through HandleException, and each
                // failing key reassigns it, so the last key that threw decides whether the pass
                // repeats.
                isProxyError = false;
                UiHelper.SetBusyState();
                string dialogTitle = string.Empty;
                string dialogContent = string.Empty;
                UiHelper.DialogType dialogType = UiHelper.DialogType.Info;
                // Holds the message of the last key that threw, or stays empty when every key
                // succeeds. BuildActivationMessage checks it for 206 and 301.
                string ClcResponseCode = string.Empty;
                isMultipleActivation = productkeysList.Count() > 1;
                foreach (var key in productkeysList)
                {
                    try
                    {
                        // The proxy user name and password come from the stored credential when
                        // one exists, so a pass after the credential prompt sends whatever is
                        // stored at that moment.
                        ActivateRequest request = new ActivateRequest()
                        {
                            ProductKey = key,
                            FeatureName = null,
                            FeatureVersion = null,
                            UserName = UserProfile.ProxyCredential != null ? UserProfile.ProxyCredential.UserName : string.Empty,
                            Password = UserProfile.ProxyCredential != null ? UserProfile.ProxyCredential.Password : null
                        };
                        
                        // A failed activation surfaces as an exception whose Message is the
                        // response code as a string, and the catch below relies on that.
                        ActivateResponsev4 activateresponse = this.licenseManager.ActivateLicense(request);
                        // Example: a single key whose response lists three features turns the flag
                        // on, so those entries use the list-style success text.
                        isMultipleActivation = isMultipleActivation || activateresponse.Response.Count() > 1; 
                        foreach (var resp in activateresponse.Response)
                        {
                            MultipleLicenseActivateResponse successLicenseResponse = new MultipleLicenseActivateResponse
                            {
                                FeatureName = resp.FeatureName,
                                FeatureVersion = resp.FeatureVersion,
                                DialogContent = isMultipleActivation ? Properties.Resource.SAM_GraceResponseListDialog_Success : Properties.Resource.SAM_Activation_SuccessfulMessage,     
                                IsBackgroundLicense = resp.IsBackgroundLicense,
                                IsStackable = resp.IsStackable,
                            };
                            successLicenseActivateResponses.Add(successLicenseResponse);
                        }
                    }
                    catch (Exception exception)
                    {
                        if (exception.Message == 100.ToString())
                        {
                            LogWriter.Info("OnlineActivateDialogViewModel.ActivateProduct", " Exception occurred on CLC call, response code {0} received for {1}. " + "Key is invalid. Please obtain a valid product key and try again.", exception.Message, "ActivateLicense");
                        }
                        ClcResponseCode = exception.Message;
                        isProxyError = this.HandleException(key, exception.Message, out dialogTitle, out dialogType, out dialogContent); 
                        

                    }

                }
                // The state object refers to the same two field lists, not to copies.
                multipleLicenseActivationStates = new MultipleLicenseActivationState
                {
                    successActivateResponse = successLicenseActivateResponses,
                    unSuccessActivateResponse = unsuccessLicenseActivateResponses
                };
                // The dialog is closed after every pass, before a message is built or the pass
                // repeats.
                CloseDialogBox();
                AdornSetter.RemoveDisabledLook();
                // On a proxy error no message is shown, and the loop sends the keys again.
                BuildActivationMessage(isProxyError, ClcResponseCode);

            } while (isProxyError);
        }
        public ICommand WindowClosing
        {
            get;
            set;
        }

        private void CancelOnlineActiveProductKeyListDialogCommand(object sender)
        {
            CancelDialogBox();
            AdornSetter.RemoveDisabledLook();
            TimerServiceControl.TimerService.ExecutePendingRefresh();
        }
        /// <summary>
        /// Handle exception for response codes
        /// </summary>
        /// <param name="productKey">found the exception for given productkey</param>
        /// <param name="exceptionMessage">exception message</param>
        /// <param name="dialogTitle">Should have to be assigned appropriate message</param>
        private bool HandleException(string productKey, string exceptionMessage, out string dialogTitle, out UiHelper.DialogType dialogType, out string dialogContent)
        {
            bool isProxyError = false;

            //Valid credentials are not provided by user and proxy credentials are not validated or incomplete.
            if (string.Equals(exceptionMessage, 300.ToString()))
            {
                // For code 300 the dialog closes and the disabled look is removed and applied
                // again, so it is in place while the proxy prompt is open.
                this.CloseDialogBox();
                AdornSetter.RemoveDisabledLook();
                AdornSetter.ApplyDisabledLook();

                // check whether session has valid credential.
                if (!CommonMethods.ValidateStoredCredentials())
                {
                    // Asks for credentials and opened new proxy dialog.
                    View.ProxyDialog proxy = new View.ProxyDialog(Model.ProxyRequester.LicenseModule, "");
                    // The prompt appears only when the stored credentials fail validation;
                    // otherwise the stored ones are reused on the next pass.
                    proxy.ShowDialog();
                }
                // Reset value of IsContinueButtonCliked variable after successful transaction to update UI after proxy dialog is closed.
                if (UserProfile.IsProxyDialogContinueClicked)
                {
                    UserProfile.IsProxyDialogContinueClicked = false;
                }
                // return true as Operation is failed because of improper credentials. 
                isProxyError = true;
            }

            // Every failure starts with the activation-error title and the error dialog type, and
            // code 104 switches the title to the incomplete-activation one.
            dialogTitle = Properties.Resource.SAM_WindowTitleForActivationError;
            dialogType = UiHelper.DialogType.Error;
            // Codes 100 and 103 use a notification text formatted with a name; every other code
            // uses its notification text as it is.
            if (exceptionMessage.Equals(100.ToString()) || exceptionMessage.Equals(103.ToString()))
            {
                dialogContent = string.Format(UserNotification.GetNotification(exceptionMessage, false), string.IsNullOrWhiteSpace("dummyfeaturename") ? Properties.Resource.SAM_GenericProductName_AddLicenseButton : "dummyfeaturename");
            }
            else
            {
                //Additional case, if licenses activated partially.
                if (exceptionMessage.Equals(104.ToString()))
                {
                    dialogTitle = Properties.Resource.SAM_WindowTitleForActivationIncomplete;
                }

                dialogContent = UserNotification.GetNotification(exceptionMessage, false);
            }
            // Each failing key adds one failure entry marked as online activation, including a 300
            // that triggers a retry.
            MultipleLicenseActivateResponse unSuccessLicenseResponse = new MultipleLicenseActivateResponse
            {
                ProductKey = productKey,
                IsOnlineActivation = true,
                DialogContent = dialogContent
            };
            unsuccessLicenseActivateResponses.Add(unSuccessLicenseResponse);

            return isProxyError;
        }
        private void BuildActivationMessage(bool isProxyError, string clcResponseCode)
        {
            // Skipped entirely on a proxy error, since ActivateProduct will run another pass.
            if (!isProxyError)
            {
                ActivationMessageHelper objActivationMessageHelper = new ActivationMessageHelper();
                objActivationMessageHelper.BuildMultipleActivationMessage(multipleLicenseActivationStates, cacheData, isMultipleActivation);
                // Code 206 closes the dialog again through CloseOnlineProductKeyListDialog, which
                // also raises RollbackDataGridRowSelection. Code 301 closes it and resets the
                // disabled look.
                if (clcResponseCode.Equals(206.ToString()))
                {
                    this.CloseOnlineProductKeyListDialog(null);
                }
                if (clcResponseCode.Equals(301.ToString()))
                {
                    this.CloseDialogBox();
                    AdornSetter.RemoveDisabledLook();
                    AdornSetter.ApplyDisabledLook(); 
                }
            }
        }
        #endregion       
    }
}
