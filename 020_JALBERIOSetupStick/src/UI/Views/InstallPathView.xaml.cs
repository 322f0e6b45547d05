/*
 * Lets the user pick an installation folder and checks it before the folder is accepted. The
 * constructor stores the starting folder as Model and queues it into the path text box. The Browse
 * button and IsValid both pass their path through Validate. Validate appends a trailing separator,
 * rejects folders under the user profile unless that is allowed, finds the drive by the path's
 * first character, and requires at least totalInstalledSize bytes free. Only a passing Validate
 * replaces Model; a failing one leaves Model unchanged and posts a message to the validation text
 * block.
 */
using System;
using System.Linq;
using System.Windows.Controls;
using System.Windows;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using System.IO;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.UI.Views
{
    public partial class InstallPathView : UserControl, IViewWithModel<DirectoryInfo>, IViewWithValidation
    {
        #region private fields
        private ILog log;
        private bool allowUsersFolder;
        #endregion

        /// <summary>
        /// Adds a separator only when one is missing, e.g. "C:\Apps" becomes "C:\Apps\" while
        /// "C:\Apps\" is returned as is.
        /// </summary>
        private string EnsureTrailingSlash(string path)
        {
            if (path.EndsWith(Path.DirectorySeparatorChar.ToString()) == false)
            {
                return path + Path.DirectorySeparatorChar;
            }

            return path;
        }
        #region Properties
        public DirectoryInfo Model { get; private set; }
        /// <summary>
        /// Space the installation needs, in bytes, compared against the drive's free space in
        /// Validate.
        /// </summary>
        private long totalInstalledSize { get; }
        public bool IsThirdParty { get; }

        #endregion

        #region Constructor
        public InstallPathView(ILog log, DirectoryInfo installPath, long totalInstalledSize, bool isThirdParty, bool allowUsersFolder = false)
        {
            InitializeComponent();
            this.log = log;
            this.totalInstalledSize = totalInstalledSize;
            IsThirdParty = isThirdParty;
            this.allowUsersFolder = allowUsersFolder;

            if (isThirdParty)
            {
                lblInstallPath.Visibility = Visibility.Hidden;
                lblThirdPartyInstallPath.Visibility = Visibility.Visible;
            }

            Model = installPath;
            // Queued on the dispatcher, so the text box is filled after the constructor returns
            // rather than during it.
            Dispatcher.BeginInvoke(new Action(() =>
            {
                txtPhysicalPath.Text = Model.FullName;
            }));
        }
        #endregion

        #region Event Handlers

        private void BtnBrowse_Click(object sender, RoutedEventArgs e)
        {
            var folderBrowser = new System.Windows.Forms.FolderBrowserDialog();
            // The folder is shown only if it passes Validate; otherwise the text box keeps its
            // previous value and the validation message explains the rejection.
            if (folderBrowser.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                folderBrowser.SelectedPath = EnsureTrailingSlash(folderBrowser.SelectedPath);
                if (Validate(folderBrowser.SelectedPath))
                {
                    txtPhysicalPath.Text = folderBrowser.SelectedPath;
                }
            }
        }
        #endregion

        #region Methods
        public bool IsValid()
        {

            log.LogMessage("txtPhysicalPath.Text: " + txtPhysicalPath.Text);
            // An empty text box falls back to the current Model path, so the preset folder is
            // still checked for space and drive state.
            if (String.IsNullOrEmpty(txtPhysicalPath.Text))
            {
                return Validate(Model.FullName);
            }
            else
            {
                return Validate(txtPhysicalPath.Text);
            }
        }

        private bool Validate(string path)
        {
            // Clears any earlier message first, so only the outcome of this check is shown.
            SetValidationMessage(string.Empty);

            try
            {
                path = EnsureTrailingSlash(path);
                // The user-profile check is a plain string prefix comparison on the path, done
                // before any drive lookup.
                if (!allowUsersFolder && path.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)))
                {
                    SetValidationMessage(Properties.Resources.CannotSelectUsersFolder);
                    return false;
                }

                // Drives are matched on the path's first letter, ignoring case; Single throws if
                // no drive or more than one matches, e.g. a path starting with a backslash, and
                // that exception is caught below.
                var drive = (from x in DriveInfo.GetDrives() where char.ToUpperInvariant(x.Name[0]) == char.ToUpperInvariant(path[0]) select x).Single();
                if (drive.IsReady)
                {
                    if (drive.AvailableFreeSpace >= totalInstalledSize)
                    {
                        // Set the install location
                        Model = new DirectoryInfo(path);
                        return true;
                    }
                    else
                    {
                        // Byte counts are divided by 1073741824 (2^30) and rounded to two
                        // decimals, e.g. 5368709120 free bytes is shown as 5.
                        SetValidationMessage(String.Format(Properties.Resources.InsufficientDiskSpace,
                            Math.Round(drive.AvailableFreeSpace / 1073741824.0f, 2),
                            Math.Round(totalInstalledSize / 1073741824.0f, 2)));
                    }
                }
                else
                {
                    SetValidationMessage(Properties.Resources.DriveNotReady);
                }

            }
            catch (Exception ex)
            {
                // Any exception, including a failed drive match, becomes the shown message and the
                // method returns false.
                SetValidationMessage(ex.Message);
            }

            return false;
        }

        public void SetValidationMessage(string message)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                tbkValidationMessage.Text = message;
            }));
        }
        #endregion
    }
}
