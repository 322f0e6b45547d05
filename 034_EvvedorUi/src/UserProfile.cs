namespace Evvedor.Ui
{
    using System;
    using System.Globalization;
    using System.Linq;
    using System.Security.Principal;
    using System.Threading;

    using Evvedor.Common.Dto.Services.DataContracts;
    using Evvedor.Downloader;
    using Evvedor.Ui.CultureSettings;
    using Evvedor.Ui.Model;

    /// <summary>
    /// User profile contains user specific information.
    /// </summary>
    public static class UserProfile
    {
        /// <summary>
        /// The SAM supported cultures.
        /// </summary>
        public static readonly CultureSetting CultureSetting;

        /// <summary>
        /// True if culture code is wrong
        /// </summary>
        public static bool IsCultureInvalid;

        /// <summary>
        /// The proxy credentials.
        /// </summary>
        private static ProxyCredentials s_proxyCredential;

        /// <summary>
        /// Gets or sets the proxy setting information.
        /// </summary>
        public static ProxySettings ProxySettings { get; set; }

        /// <summary>
        /// Initializes static members of the <see cref="UserProfile"/> class.
        /// </summary>
        static UserProfile()
        {
            // Assigning through the property rather than the field also passes the credentials on
            // to DownloadWrapper.
            ProxyCredential = new ProxyCredentials();
            CultureSetting = new CultureSetting();
        }

        /// <summary>
        /// Gets a value indicating whether the logged in user is administrator.
        /// </summary>
        public static bool IsUserAdministrator
        {
            get
            {
                // Evaluated on every read, not cached.
                var principal = new WindowsPrincipal(WindowsIdentity.GetCurrent());
                return principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
        }

        /// <summary>
        /// Gets or sets the proxy credential.
        /// </summary>
        public static ProxyCredentials ProxyCredential
        {
            get
            {
                return s_proxyCredential;
            }

            set
            {
                // Every change is pushed to DownloadWrapper, including null from Cleanup.
                s_proxyCredential = value;
                DownloadWrapper.ProxyCredential = value;
            }
        }

        /// <summary>
        /// Gets or sets the current user culture.
        /// </summary>
        public static CultureInfo CurrentUserCulture { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether online licensing enabled for the logged in user.
        /// </summary>
        public static bool IsOnlineLicensingEnabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the download is already in progress.
        /// </summary>
        public static bool IsDownloadRunning { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the refresh is already in progress.
        /// </summary>
        public static bool IsRefreshRunning { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether is history enabled.
        /// </summary>
        public static bool IsHistoryEnabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [is proxy dialog continue clicked] .
        /// </summary>
        /// <value>
        ///   <c>true</c> if [is proxy dialog continue clicked]; otherwise, <c>false</c>.
        /// </value>
        public static bool IsProxyDialogContinueClicked { get; set; }

        /// <summary>
        /// Loads the culture information for the user.
        /// </summary>
        public static void LoadCulture()
        {
            var userCultureName = string.Empty;
            try
            {
                var preferedCultureValue = UserProfile.CultureSetting.UserLanguagePreference;

                var samCultures = UserProfile.CultureSetting.GetSamSupportedCulture();
                // Order of choice: the user preference, then the system culture if it is
                // supported, then en-US.
                if (!string.IsNullOrEmpty(preferedCultureValue))
                {
                    // Upper-casing both sides makes the match ignore case.
                    if (samCultures.Any(l => l.Key.ToUpper().Equals(preferedCultureValue.ToUpper())))
                    {
                        UserProfile.CurrentUserCulture = new CultureInfo(preferedCultureValue);
                        return;
                    }

                    // An unsupported preference shows a warning and falls through to the system
                    // culture.
                    UserProfile.CultureSetting.ShowInvalidCultureWarning(preferedCultureValue);
                }

                UserProfile.CurrentUserCulture =
                    samCultures.Any(l => l.Key.ToUpper() == UserProfile.CultureSetting.SystemCurrentCulture.ToUpper()) ?
                    new CultureInfo(UserProfile.CultureSetting.SystemCurrentCulture) :
                    new CultureInfo("en-US");
            }
            catch (Exception)
            {
                // Any failure, such as CultureInfo rejecting a name, falls back to en-US.
                UserProfile.CultureSetting.ShowInvalidCultureWarning(userCultureName);
                UserProfile.CurrentUserCulture = new CultureInfo("en-US");
            }
            finally
            {
                try
                {
                    // The finally block also runs after the early return above, so the chosen
                    // culture is saved and applied on every path. Saving is best-effort and must
                    // not stop it being applied.
                    UserProfile.CultureSetting.SaveUserDisplayLanguagePreference(UserProfile.CurrentUserCulture.Name);
                }
                catch (Exception)
                {
                }

                TranslationSource.Instance.CurrentCulture = UserProfile.CurrentUserCulture;
                // Only the current thread's UI culture is set.
                Thread.CurrentThread.CurrentUICulture = UserProfile.CurrentUserCulture;
            }
        }

        /// <summary>
        /// Cleanup the user profile information.
        /// </summary>
        public static void Cleanup()
        {
            // Setting null through the property also clears DownloadWrapper's credentials.
            ProxyCredential = null;
            CurrentUserCulture = null;
        }
    }
}
