/*
 * Drives the online-deactivation dialog. It holds the DeactivateModel items to process and builds
 * the dialog text from ProductName. DeactivateOnline sends one DeactivateRequest per item through
 * the LicensingManager created in the constructor, fills each item's Status and Error in place,
 * and then shows the whole collection in DeactivateOnlineStatusDialog. CloseDialogBox is invoked
 * without a null check, so the owning view must set it before any command runs. When a failure
 * message is "300", HandleException may show ProxyDialog; if Continue was pressed there,
 * DeactivateOnline repeats the whole pass.
 */
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;
using System;
using System.Collections.ObjectModel;
using Evvedor.Ui.Model;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using System.Windows.Input;
using System.Windows.Controls;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.Properties;
using Evvedor.Ui.AdornDecorator;

namespace Evvedor.Ui.ViewModel
{
    public class OnlineDeactivateDialogViewModel : ViewModelBase
    {
        #region Private Members
        private readonly ICommand closeOnlineDeactivateDialogCommand;
        private readonly ICommand deactivateOnlineCommand;
        private readonly ILicenseManager licenseManager;
        private string deactivateDialogContent;
        /// <summary>
        /// The initializer is replaced in the constructor by the collection passed in.
        /// </summary>
        private ObservableCollection<DeactivateModel> deactivateItems = new ObservableCollection<DeactivateModel>();
        private string productName;
        #endregion

        #region Constructor
        public OnlineDeactivateDialogViewModel(ObservableCollection<DeactivateModel> items)
        {
            closeOnlineDeactivateDialogCommand = new BaseCommand(CloseOnlineDeactivationDialog);
            deactivateOnlineCommand = new BaseCommand(DeactivateOnline);
            licenseManager = new LicensingManager();
            // Assigned through the property so bindings are notified.
            DeactivateInventoryStatus = items;
        }
        #endregion

        #region Public Members
        public ObservableCollection<DeactivateModel> DeactivateInventoryStatus
        {
            get
            {
                return deactivateItems;
            }
            set
            {
                deactivateItems = value;
                OnPropertyChanged("DeactivateInventoryStatus");
            }
        }

        public string ActivationId { get; set; }
        /// <summary>
        /// Set by the owning view to close its window; every path of both commands calls it.
        /// </summary>
        public Action CloseDialogBox { get; set; }
        public ICommand CloseOnlineDeactivateDialogCommand { get { return closeOnlineDeactivateDialogCommand; } }
        public string DeactivateDialogContent { get { return deactivateDialogContent; } set { deactivateDialogContent = value; OnPropertyChanged("DeactivateDialogContent"); } }
        public ICommand DeactivateOnlineCommand { get { return deactivateOnlineCommand; } }
        /// <summary>
        /// Each ProductName assignment reformats DeactivateDialogContent from the resource with the
        /// new name, replacing any content set directly before.
        /// </summary>
        public string ProductName { get { return productName; } set { productName = value; OnPropertyChanged("ProductName"); this.DeactivateDialogContent = string.Format(Evvedor.Ui.Properties.Resource.SAM_DeactivateOnlineDialogContent1_New, this.ProductName); } }

        /// <summary>
        /// Used For Closing Deactivate Online Dialog Box
        /// </summary>
        /// <param name="sender"></param>
        public void CloseOnlineDeactivationDialog(object sender)
        {
            // The dialog is closed first and the main window's disabled look is then removed.
            CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }

        /// <summary>
        /// Used For  OnlineDeactivation Process
        /// </summary>
        /// <param name="sender"></param>
        public void DeactivateOnline(object sender)
        {
            bool isProxyError;

            // Repeats while isProxyError is true. The flag takes the result for the last failing
            // item: if item A fails with "300" and Continue is pressed, it becomes true, but if
            // item B then fails with another message, it becomes false and no retry happens.
            do
            {
                isProxyError = false;
                UiHelper.SetBusyState();
                // These are reset on every pass; of the three, only dialogContent is used in this
                // method, to fill each item's Error.
                string dialogTitle = string.Empty;
                string dialogContent = string.Empty;
                UiHelper.DialogType dialogType = UiHelper.DialogType.Info;

                if (DeactivateInventoryStatus.Count > 0)
                {
                    // Closes the confirmation dialog before any request is sent.
                    CloseDialogBox();
                    foreach (var deactivateItem in DeactivateInventoryStatus)
                    {
                        try
                        {
                            // The credentials are read per item, so on a retry the ones saved by
                            // ProxyDialog are picked up. The password is sent as the stored
                            // protected bytes.
                            string username = UserProfile.ProxyCredential != null ? UserProfile.ProxyCredential.UserName : string.Empty;
                            byte[] protectedPassword = UserProfile.ProxyCredential != null ? UserProfile.ProxyCredential.Password : null;

                            this.licenseManager.DeactivateLicense(new DeactivateRequest { ActivationId = deactivateItem.ActivationId, UserName = username, Password = protectedPassword });
                            // A failing item does not stop the loop; every item gets its own
                            // Success or UnSuccess status.
                            deactivateItem.Status = Resource.SAM_GraceResponseListDialog_Success;
                        }
                        catch (Exception fe)
                        {
                            LogWriter.Info("OnlineDeactivateDialogViewModel.DeactivateOnline", "Exception occurred on CLC call, response code {0} received for {1}.", fe.Message, "DeactivateLicense");
                            isProxyError = HandleException(fe.Message, ref dialogTitle, ref dialogContent, ref dialogType);
                            deactivateItem.Status = Resource.SAM_GraceResponseListDialog_UnSuccess;
                            // For a "300" failure HandleException leaves dialogContent unchanged,
                            // so Error receives an empty string or the text from an earlier
                            // failing item in this pass.
                            deactivateItem.Error = dialogContent;
                        }
                    }

                    // Shown after every pass, including one that is followed by a retry; on the
                    // retry each item's Status is written again.
                    var notificationDialog = new DeactivateOnlineStatusDialog(DeactivateInventoryStatus);
                    notificationDialog.ShowDialog();

                }
                else
                {
                    // With no items, an error notification is shown instead; isProxyError stays
                    // false, so the loop ends.
                    CloseDialogBox();
                    AdornSetter.RemoveDisabledLook();
                    NotificationDialog dialog = new NotificationDialog(Resource.SAM_OnlineDeactivationNotificationDialogTitle, Resource.SAM_OnlineDeactivationNotificationDialogContent, UiHelper.DialogType.Error);
                    dialog.ShowMessage();
                }


            } while (isProxyError);
        }

        /// <summary>
        /// Handles finally actions: closes the dialog and shows the notification
        /// </summary>
        /// <param name="isProxyError"></param>
        /// <param name="dialogTitle"></param>
        /// <param name="dialogContent"></param>
        /// <param name="dialogType"></param>
        private void HandleFinally(bool isProxyError, string dialogTitle, string dialogContent, UiHelper.DialogType dialogType)
        {

            // Shows the notification and restores the window only when the failure was not a proxy
            // retry.
            if (!isProxyError)
            {
                CloseDialogBox();
                AdornSetter.RemoveDisabledLook();
                NotificationDialog dialog = new NotificationDialog(dialogTitle, dialogContent, dialogType);
                dialog.ShowMessage();
            }
        }

        private bool HandleException(string exceptionMessage, ref string dialogTitle, ref string dialogContent, ref UiHelper.DialogType dialogType)
        {
            // Exact ordinal comparison, so "300" must be the entire exception message.
            if (string.Equals(exceptionMessage, "300"))
            {
                CloseDialogBox();
                // The disabled look is removed and immediately reapplied before the proxy prompt
                // appears.
                AdornSetter.RemoveDisabledLook();
                AdornSetter.ApplyDisabledLook();
                // When stored proxy credentials validate, no prompt is shown and the Continue flag
                // alone decides whether to retry.
                var isProxyFromConfigReadable = CommonMethods.ValidateStoredCredentials();
                if (!isProxyFromConfigReadable)
                {
                    var dialog = new ProxyDialog(Model.ProxyRequester.LicenseModule, "");
                    dialog.ShowDialog();
                }
                if (UserProfile.IsProxyDialogContinueClicked)
                {
                    // Cleared so that a later check does not reuse this Continue click.
                    UserProfile.IsProxyDialogContinueClicked = false;
                    return true;
                }
            }
            else
            {
                // Messages other than "300" are turned into user text by UserNotification and mark
                // the dialog as an error.
                dialogTitle = Resource.SAM_OnlineDeactivationNotificationDialogTitle;
                dialogContent = UserNotification.GetNotification(exceptionMessage, false);
                dialogType = UiHelper.DialogType.Error;
            }
            // Also reached for "300" when Continue was not pressed, so no retry happens.
            return false;
        }

        #endregion
    }
}
