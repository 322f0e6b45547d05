/*
 * Collects the advanced-feature choices and, for the standalone option, a password with its
 * confirmation, then turns them into an AdvancedFeaturesModel. Radio-button changes enable or
 * disable the password boxes, password edits give live feedback, and IsValid rebuilds Model from
 * the current controls before the setup can go on. For uninstall, the constructor relabels the
 * options and hides the password panel, and IsValid skips the password checks. Validation text is
 * always written through the dispatcher.
 */
using JALBERIO.Setup.Stick.Models;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;

namespace JALBERIO.Setup.Stick.UI.Views
{
    /// <summary>
    /// Interaction logic for AdvancedFeaturesView.xaml
    /// </summary>
    public partial class AdvancedFeaturesView : UserControl, IViewWithModel<AdvancedFeaturesModel>, IViewWithValidation, IView
    {
        /// <summary>
        /// Kept so that IsValid can treat uninstall differently from install.
        /// </summary>
        private LaunchAction launchAction;
        private readonly ILog log;

        public bool InstallAdvancedFeaturesStandalone
        {
            // IsChecked is a nullable bool, and null counts as not selected.
            get { return radInstallAdvancedFeaturesStandalone.IsChecked ?? false; }
        }

        public bool InstallAdvancedFeaturesWindows
        {
            get { return radInstallAdvancedFeaturesWindows.IsChecked ?? false; }
        }

        /// <summary>
        /// Replaced with a new model only when IsValid returns true, so a failed check leaves the
        /// earlier model in place.
        /// </summary>
        public AdvancedFeaturesModel Model { get; private set; }

        private const int passwordMinLength = 8;
        private const int passwordMaxLength = 50;
        /// <summary>
        /// The doubled braces in the interpolated string become literal braces, which gives the
        /// quantifier {8,50}. The lookaheads require at least one uppercase letter, one lowercase
        /// letter, one digit and one of @#!?$%.-, and no other characters are allowed. For example,
        /// "Xyzwvut1!" passes, while "xyzwvut1!" fails because it has no uppercase letter.
        /// </summary>
        private string passwordComplexityRegex = $"^(?=.*[A-Z])(?=.*[a-z])(?=.*\\d)(?=.*[@#!?$%.\\-])[A-Za-z\\d@#!?$%.\\-]{{{passwordMinLength.ToString()},{passwordMaxLength.ToString()}}}$";
        /// <summary>
        /// Matches any password that contains one of these words anywhere. IsPasswordValid applies
        /// it ignoring case, so "Abcd1234!" is rejected even though it meets the complexity rule.
        /// </summary>
        private string restrictedPasswordWordsRegex = @"^.*(ABCD|Admin|Adobe|Alarms|Apple|ChangeMe|Controls|Demo|Donald|Guest|HVAC|Dranotra|LetMeIn|Lucky|Garvevex|Password|Qwerty|Supervisor|Test|Welcome|JALBERIO|XMG).*$";

        /// <summary>
        /// Initializes a new instance of the <see cref="AdvancedFeaturesView"/> class.
        /// </summary>
        public AdvancedFeaturesView(LaunchAction launchAction, ILog log)
        {
            this.launchAction = launchAction;

            this.log = log;
            log.LogMessage("Initializing AdvancedFeaturesView.");

            InitializeComponent();

            // Default model that holds until IsValid first succeeds.
            Model = new AdvancedFeaturesModel((int)state.No, string.Empty, (int)installState.None);

            // Both Checked and Unchecked are handled, so the password boxes follow the standalone
            // choice whichever way it changes.
            radInstallAdvancedFeaturesLocally.Checked += new RoutedEventHandler(CheckboxAdvancedFeaturesChanged);
            radInstallAdvancedFeaturesLocally.Unchecked += new RoutedEventHandler(CheckboxAdvancedFeaturesChanged);
            radInstallAdvancedFeaturesStandalone.Checked += new RoutedEventHandler(CheckboxAdvancedFeaturesChanged);
            radInstallAdvancedFeaturesStandalone.Unchecked += new RoutedEventHandler(CheckboxAdvancedFeaturesChanged);
            txtPassword.PasswordChanged += new RoutedEventHandler(PasswordChanged);
            txtPasswordConfirm.PasswordChanged += new RoutedEventHandler(PasswordChanged);
            radInstallAdvancedFeaturesWindows.Checked += new RoutedEventHandler(CheckboxAdvancedFeaturesChanged);
            radInstallAdvancedFeaturesWindows.Unchecked += new RoutedEventHandler(CheckboxAdvancedFeaturesChanged);

            // Hide password panel for when the users are uninstalling
            if (this.launchAction.Equals(LaunchAction.Uninstall))
            {
                log.LogMessage("Uninstalling so hiding the password panel of Advanced Features");
                tbkAdvancedFeaturesWarning.Text = Properties.Resources.AdvancedFeaturesUninstallWarning;
                radInstallAdvancedFeaturesLocally.Content = Properties.Resources.UninstallAdvancedFeaturesLocally;
                radInstallAdvancedFeaturesStandalone.Content = Properties.Resources.UninstallAdvancedFeaturesStandalone;
                PasswordAdvancedFeaturesStandalonePanel.Visibility = Visibility.Collapsed;
                // The row height is set to zero as well, so the hidden panel's row takes no space.
                AdvancedFeaturesStandalonePanelRowDefinition.Height = new GridLength(0);
                radInstallAdvancedFeaturesWindows.Content = Properties.Resources.UninstallAdvancedFeaturesWindows;
            }
        }

        public bool IsValid()
        {
            // No errors yet
            SetValidationMessage(string.Empty);

            // Password checks are skipped when standalone is not chosen or when uninstalling.
            // During uninstall the model records no password even if standalone is checked.
            if (!InstallAdvancedFeaturesStandalone || (launchAction.Equals(LaunchAction.Uninstall)))
            {
                if (!InstallAdvancedFeaturesStandalone)
                {
                    log.LogMessage("Advanced features standalone is not enabled. Continuing with install.");
                }
                else
                {
                    log.LogMessage("Uninstall sequence is running. Continuing on.");
                }
              
                SetValidationMessage(string.Empty);
                // Only this branch can record the Windows choice. A validated standalone install
                // always records installState.None.
                this.Model = new AdvancedFeaturesModel((int)state.No, string.Empty, InstallAdvancedFeaturesWindows ? (int)installState.Windows : (int)installState.None);
                return true;
            }

            var password = txtPassword.Password;
            var passwordConfirmation = txtPasswordConfirm.Password;

            // Rules are checked before the two entries are compared, so the rule message wins when
            // both checks fail.
            if (!IsPasswordValid(password))
            {
                log.LogMessage("Advanced features password does not meet complexity requirements. Preventing install from continuning.");
                SetValidationMessage(Properties.Resources.PasswordIsNotValid);
                return false;
            }

            if (!password.Equals(passwordConfirmation))
            {
                log.LogMessage("Advanced features passwords do not match. Preventing install from continuning.");
                SetValidationMessage(Properties.Resources.PasswordsDoNotMatch);
                return false;
            }

            // This is the only place that records state.Yes together with the entered password.
            this.Model = new AdvancedFeaturesModel((int)state.Yes, password, (int)installState.None);
            log.LogMessage("Advanced features passwords match and are valid. Continuing with install.");
            return true;
        }

        public void SetValidationMessage(string message)
        {
            // BeginInvoke queues the update, and updates queued one after another run in order, so
            // the last queued message is the one shown.
            this.Dispatcher.BeginInvoke(new System.Action(() => { tbkValidationMessage.Text = message; }));
        }

        private void CheckboxAdvancedFeaturesChanged(object sender, RoutedEventArgs e)
        {
            // The boxes keep their text while disabled, but IsValid ignores it unless standalone
            // is selected.
            txtPassword.IsEnabled = InstallAdvancedFeaturesStandalone;
            txtPasswordConfirm.IsEnabled = InstallAdvancedFeaturesStandalone;
            if (!InstallAdvancedFeaturesStandalone)
            {
                SetValidationMessage(string.Empty);
            }
        }

        private void PasswordChanged(object sender, RoutedEventArgs e)
        {
            var password = txtPassword.Password;
            var passwordConfirmation = txtPasswordConfirm.Password;

            // Follows the order in IsValid. An invalid first password returns early, so the
            // mismatch message cannot replace the rule message. When the password is valid, the
            // message cleared here may be overwritten by the mismatch message queued after it.
            if (IsPasswordValid(password))
            {
                SetValidationMessage(string.Empty);
            }
            else
            {
                SetValidationMessage(Properties.Resources.PasswordIsNotValid);
                return;
            }
            if (!password.Equals(passwordConfirmation))
            {
                SetValidationMessage(Properties.Resources.PasswordsDoNotMatch);
            }
            else
            {
                SetValidationMessage(string.Empty);
            }
        }

        private bool IsPasswordValid(string password)
        {
           
            // A new Regex is built on each call. The restricted-word check runs first, and either
            // failing check returns false, so the caller shows the same message for both.
            var restrictedPasswordWordsRegexMatch = new Regex(restrictedPasswordWordsRegex, RegexOptions.IgnoreCase);
            if (restrictedPasswordWordsRegexMatch.IsMatch(password))
            {
                return false;
            }

            var passwordComplexityRegexMatch = new Regex(passwordComplexityRegex);
            if (!passwordComplexityRegexMatch.IsMatch(password))
            {
                return false;
            }

            return true;
        }
    }
}
