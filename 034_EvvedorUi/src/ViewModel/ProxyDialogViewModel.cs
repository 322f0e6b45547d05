/*
 * Backs the proxy-credentials dialog. It holds the typed user name and SecureString password,
 * shows a validation message for each field, and reports the outcome to callers through the static
 * UserProfile.IsProxyDialogContinueClicked flag and UserProfile.ProxyCredential. Continue checks
 * that both fields are filled. For the Common and UpdateModule requesters it then tests the
 * credentials with the licensing service's GetConnectionStatus, stores the protected password in
 * UserProfile and saves the credentials under "SMProxyCredentials" in the local credential store.
 * Cancel clears the fields, the flag and the stored credential. Both commands call
 * CancelDialogBox, which the owning view must set.
 */
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;
using System;
using System.Net;
using System.Security;
using System.Windows.Input;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Model;
using CredentialManagement;
using Evvedor.Ui.Helper;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Common.Configuration;
using SecureStringWrapper = Evvedor.Ui.Utility.SecureStringWrapper;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;

namespace Evvedor.Ui.ViewModel
{
    public class ProxyDialogViewModel : ViewModelBase
    {
        #region Private Members
        private string username;
        private System.Security.SecureString password;
        private string usernameValidationMessage;
        private string passwordValidationMessage;
        #endregion

        #region Constructor
        /// <summary>
        /// The url defaults to an empty string and is read only by CheckProxyAuthForUpdateModule.
        /// </summary>
        public ProxyDialogViewModel(ProxyRequester proxyRequester, string url = "")
        {
            InitializeBaseCommand();
            ProxyRequester = proxyRequester;
            WebRequestUrl = url;
        }
        #endregion

        #region Public Members
        public Action CancelDialogBox { get; set; }
        public ICommand CancelProxyDialogCommand { get; private set; }
        private ProxyRequester ProxyRequester { get; set; }
        private string WebRequestUrl { get; set; }
        public ICommand ContinueProxyDialogCommand { get; private set; }
        public string UsernameValidationMessage
        {
            get
            {
                return usernameValidationMessage;
            }
            set
            {
                usernameValidationMessage = value;
                OnPropertyChanged("UsernameValidationMessage");
            }
        }
        public string PasswordValidationMessage
        {
            get
            {
                return passwordValidationMessage;
            }
            set
            {
                passwordValidationMessage = value;
                OnPropertyChanged("PasswordValidationMessage");
            }
        }
        public string UserName
        {
            get
            {
                return username;
            }
            set
            {
                username = value;
                // Typing in the field clears its earlier validation message.
                this.UsernameValidationMessage = string.Empty;
                OnPropertyChanged("UserName");
            }
        }
        public SecureString Password
        {
            get
            {
                return password;
            }
            set
            {
                password = value;
                this.PasswordValidationMessage = string.Empty;
                OnPropertyChanged("Password");
            }
        }

        /// <summary>
        /// Closing the Proxy dialog
        /// </summary>
        /// <param name="sender"></param>
        private void CancelProxyDialog(object sender)
        {
            // Reset so that callers reading the flag after the dialog closes, such as the
            // deactivation retry, see that Continue was not pressed.
            UserProfile.IsProxyDialogContinueClicked = false;
            this.UserName = string.Empty;
            this.Password = null;
            // Dropping the stored credential means later requests read null from
            // UserProfile.ProxyCredential.
            UserProfile.ProxyCredential = null;
            CancelDialogBox();
            AdornSetter.RemoveDisabledLook();
        }

        /// <summary>
        /// check whether the entered credentials are wrong or not and validating the username and password fields
        /// </summary>
        /// <param name="sender"></param>
        private void ContinueProxyDialog(object sender)
        {
            // Example: a user name of spaces with a three-character password sets only
            // UsernameValidationMessage, sets PasswordValidationMessage to null, and keeps the
            // dialog open.
            if (string.IsNullOrWhiteSpace(UserName) || Password == null || Password.Length == 0)
            {
                UsernameValidationMessage = string.IsNullOrWhiteSpace(UserName) ? Resource.SAM_ProxyDialogUserNameEmptyMessage : null;
                PasswordValidationMessage = (Password == null || Password.Length == 0) ? Resource.SAM_ProxyDialogPasswordEmptyMessage : null;
            }
            else
            {
                // Other requesters, such as LicenseModule, skip the check, and the typed
                // credentials are not stored by this method.
                if (ProxyRequester == ProxyRequester.Common || ProxyRequester == ProxyRequester.UpdateModule)
                {
                    CheckProxyAuthForLicenseModule();
                }
                // Continue is reported and the dialog closed whether or not the check succeeded;
                // after a "300" or "114" failure ProxyCredential has already been cleared.
                UserProfile.IsProxyDialogContinueClicked = true;
                CancelDialogBox();
            }
        }


        private void CheckProxyAuthForLicenseModule()
        {
            try
            {
                ILicenseManager _licensingManager = new LicensingManager();
                // Reuses the existing credential object or creates one. The user name is written
                // before the check, so a failure with another message leaves the new name in
                // place.
                UserProfile.ProxyCredential = (UserProfile.ProxyCredential ?? new ProxyCredentials());
                UserProfile.ProxyCredential.UserName = UserName;
                using (var wrapper = new SecureStringWrapper(Password))
                {
                    // The password bytes are protected before sending; the wrapper is disposed
                    // when the using block ends.
                    byte[] protectedPassword = EvvedorSecurity.Protect(wrapper.ToByteArray());
                    // If this throws, the next line is skipped and the protected password is not
                    // stored.
                    _licensingManager.GetConnectionStatus(new ProxyCredentials { UserName = UserName, Password = protectedPassword });
                    UserProfile.ProxyCredential.Password = protectedPassword;
                }
                // NetworkCredential exposes the SecurePassword as a plain string, which is what
                // the credential store takes; it is persisted for the local computer.
                NetworkCredential netcred = new NetworkCredential { UserName = UserName, SecurePassword = Password };
                CredentialUtility.SetCredentials("SMProxyCredentials", UserProfile.ProxyCredential.UserName, netcred.Password, PersistanceType.LocalComputer);
                // The SecureString is disposed after saving, while the Password property still
                // references it.
                Password.Dispose();
            }
            catch (Exception ex)
            {
                // Any failure removes the saved "SMProxyCredentials" entry.
                CredentialUtility.RemoveCredentials("SMProxyCredentials");
                LogWriter.Info("ProxyDialogViewModel.ContinueProxyDialog", "Exception occurred on CLC call, response code {0} received for {1}.", ex.Message, "GetConnectionStatus");
                // Only "300" or "114" clear ProxyCredential and show the error dialog; any other
                // message is only logged.
                if (string.Equals(ex.Message, "300") || string.Equals(ex.Message, "114"))
                {
                    UserProfile.ProxyCredential = null;
                    NotificationDialog dialog = new NotificationDialog(Resource.SAM_WINDOW_TITLE_PROXY_CREDENTIALS_ERROR, Resource.SAM_USRMSG_PROXY_CREDENTIALS_ERROR, UiHelper.DialogType.Error);
                    dialog.ShowMessage();
                }
            }
        }

        /// <summary>
        /// Tests the typed credentials by downloading WebRequestUrl through a WebProxy built from
        /// UserProfile.ProxySettings. Only after a successful download does it store the protected
        /// password and save the credentials.
        /// </summary>
        private void CheckProxyAuthForUpdateModule()
        {
            try
            {
                using (WebClient client = new WebClient())
                {
                    WebProxy proxy = new WebProxy(UserProfile.ProxySettings.ProxyHostUrl, UserProfile.ProxySettings.ProxyPortNo);
                    proxy.Credentials = new NetworkCredential { UserName = UserName, SecurePassword = Password };
                    client.Proxy = proxy;
                    client.DownloadString(WebRequestUrl);
                    UserProfile.ProxyCredential = (UserProfile.ProxyCredential ?? new ProxyCredentials());
                    UserProfile.ProxyCredential.UserName = UserName;
                    using (var wrapper = new SecureStringWrapper(Password))
                    {
                        byte[] protectedPassword = EvvedorSecurity.Protect(wrapper.ToByteArray());
                        UserProfile.ProxyCredential.Password = protectedPassword;
                    }

                    // The password saved here comes from
                    // UserProfile.ProxySettings.WebProxy.Credentials, cast to NetworkCredential,
                    // not from the typed Password.
                    CredentialUtility.SetCredentials("SMProxyCredentials", UserProfile.ProxyCredential.UserName, ((NetworkCredential)UserProfile.ProxySettings.WebProxy.Credentials).Password, PersistanceType.LocalComputer);
                    Password.Dispose();
                }
            }
            catch (WebException webException)
            {
                LogWriter.Trace("ProxyDialogViewModel.ContinueProxyDialog", webException.Message);
                // Only a response with HTTP 407 clears ProxyCredential and shows the error dialog;
                // other web errors are only traced.
                if (webException.Response != null && ((HttpWebResponse)webException.Response).StatusCode == HttpStatusCode.ProxyAuthenticationRequired)
                {
                    UserProfile.ProxyCredential = null;
                    NotificationDialog dialog = new NotificationDialog(Resource.SAM_WINDOW_TITLE_PROXY_CREDENTIALS_ERROR, Resource.SAM_USRMSG_PROXY_CREDENTIALS_ERROR, UiHelper.DialogType.Error);
                    dialog.ShowMessage();
                }
            }
            catch (Exception ex)
            {
                // Any other exception is traced, and the user sees nothing.
                LogWriter.Trace("ProxyDialogViewModel.ContinueProxyDialog", ex.Message);
              
            }
        }

        /// <summary>
        /// used to maps the ICommand properties 
        /// </summary>
        private void InitializeBaseCommand()
        {
            // Called first in the constructor, so both commands exist before the view binds to
            // them.
            CancelProxyDialogCommand = new BaseCommand(CancelProxyDialog);
            ContinueProxyDialogCommand = new BaseCommand(ContinueProxyDialog);
        }

        #endregion
    }
}
