/*
 * Checks whether proxy credentials saved in the credential store still work. It loads them,
 * protects the password, asks the licensing manager for connection status with them and, if no
 * exception occurs, copies them into UserProfile. Any exception deletes the saved entry and the
 * check reports false.
 */
namespace Evvedor.Ui.Utility
{ 
    using System.Security;
    using Evvedor.Common.Configuration;
    using Evvedor.Common.Dto.Services.DataContracts;
    using Evvedor.Common.Dto.Services.ServiceContracts;
    using Evvedor.Ui.ExternalInterface.MLDA.Impl;

    public class CommonMethods
    {
        /// <summary>
        /// Validate Stored Credentials
        /// </summary>
        public static bool ValidateStoredCredentials()
        {
            // Any exception, including one from GetConnectionStatus, reaches the catch below; it
            // deletes the stored entry, so a later call finds no entry and returns false.
            try
            {
                UserPass retrievedCredsFromVault = CredentialUtility.GetCredential("SMProxyCredentials");
                var Username = string.Empty;
                // A missing entry comes back from GetCredential as empty strings, so it also ends
                // here with false and leaves UserProfile untouched.
                if (string.IsNullOrWhiteSpace(retrievedCredsFromVault.Username) || retrievedCredsFromVault.Password == null || retrievedCredsFromVault.Password.Length == 0)
                {
                    return false;
                }

                Username = retrievedCredsFromVault.Username;
                SecureString passwordSecureString = GenerateSecureString(retrievedCredsFromVault.Password);

                ILicenseManager licenseMngr = new LicensingManager();
                UserProfile.ProxyCredential = UserProfile.ProxyCredential ?? new ProxyCredentials();
                // The user name is set on the profile before the connection check, but the
                // password is set only after GetConnectionStatus returns.
                UserProfile.ProxyCredential.UserName = Username;

                using (var secureStorageWrapperUI = new SecureStringWrapper(passwordSecureString))
                {
                    // The password reaches the licensing manager only as the bytes from
                    // EvvedorSecurity.Protect, and those same bytes are stored on the profile.
                    byte[] secureStoragebytes = EvvedorSecurity.Protect(secureStorageWrapperUI.ToByteArray());
                    licenseMngr.GetConnectionStatus(new ProxyCredentials { UserName = Username, Password = secureStoragebytes });
                    UserProfile.ProxyCredential.Password = secureStoragebytes;
                }

                passwordSecureString.Dispose();
                UserProfile.IsProxyDialogContinueClicked = true;
                return true;
            }
            catch (System.Exception)
            {
                CredentialUtility.RemoveCredentials("SMProxyCredentials");
                return false;
            }
        }

        /// <summary>
        /// Generate Secure String
        /// </summary>
        /// <param name="securedata">inputs inserted by user</param>
        private static SecureString GenerateSecureString(string securedata)
        {
            // Copies the text one character at a time; the caller has already rejected null and
            // empty passwords.
            SecureString secureString = new SecureString();
            string unsecureString = securedata;
            foreach (char c in unsecureString)
            {
                secureString.AppendChar(c);
            }

            return secureString;
        }
    }
}
