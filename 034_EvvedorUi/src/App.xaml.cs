/*
 * Starts the WPF tray application as a single instance. The constructor first checks the service
 * executables in two sibling install folders, then takes a named mutex. If another process already
 * holds that mutex, it brings that process's window forward and shuts down before it registers
 * exit handling or loads the culture. The instance that owns the mutex hooks Exit, so the tray
 * icon, the user profile and the mutex are released together. AppStartup later sets up the shared
 * tray icon and opens either the main window or the terms dialog.
 */
namespace Evvedor.Ui
{
    using System;
    using System.Diagnostics;
    using System.Runtime.InteropServices;
    using System.Windows;
    using System.Windows.Forms;

    using Evvedor.Common.Logging;
    using Evvedor.Ui.View;
    using System.Threading;
    using Evvedor.Ui.Utility;
    using Evvedor.Ui.Model;
    using Evvedor.Common.Service;
    using System.IO;
    using Evvedor.Common.Configuration;
    using System.Linq;

    using Drawing = System.Drawing;

    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App
    {
        /// <summary>
        /// Shared tray icon: created in the constructor, given its icon, text and click handler in
        /// AppStartup, and disposed by CloseMutexHandler on exit.
        /// </summary>
        public static NotifyIcon _notifyIcon;

        /// <summary>
        /// The mutex to allow the program to have resource lock.
        /// </summary>
        private readonly Mutex mutex;

        /// <summary>
        /// The log writer.
        /// </summary>
        private readonly ILogger logWriter;

        /// <summary>
        /// Initializes the application, validates the installed files and
        /// switches to an already running instance if there is one.
        /// </summary>
        private App()
        {
            logWriter = Evvedor.Common.Logging.Impl.Logger.Instance();

            ValidateAssembly();

            bool TryGetMutex;
            // The out flag is true only when this call created the named mutex; a second process
            // using the same name gets false and takes the branch below.
            mutex = new Mutex(true, "Evvedor.Ui.exe", out TryGetMutex);

            _notifyIcon = new NotifyIcon();
            
            if (!TryGetMutex)
            {
                Process thisAppProcess = Process.GetCurrentProcess();
                // Processes are matched by this executable's process name, and the loop switches
                // to the first one whose Id differs from this process.
                Process[] otherAppProcesses = Process.GetProcessesByName(thisAppProcess.ProcessName);
                foreach (Process otherAppProcess in otherAppProcesses)
                {
                    if (otherAppProcess.Id != thisAppProcess.Id)
                    {
                        SwitchToThisWindow(otherAppProcess.MainWindowHandle, true);
                        break;
                    }
                }
                // Returning here skips the Exit subscription and culture loading, so this instance
                // never tries to close a mutex it does not own.
                App.Current.Shutdown();
                return;
            }

            this.Exit += this.CloseMutexHandler;
            UserProfile.LoadCulture();
        }


        /// <summary>
        /// Called on application exit. Closes the mutex.
        /// </summary>
        /// <param name="sender">Object Sender</param>
        /// <param name="e">EventArgs e</param>
        protected virtual void CloseMutexHandler(object sender, EventArgs e)
        {
            _notifyIcon.Dispose();
            UserProfile.Cleanup();
            this.mutex.Close();
        }

        #region Native
        [DllImport("User32.dll", SetLastError = true)]
        static extern void SwitchToThisWindow(IntPtr windowHandle, bool usingAltTab);
        #endregion
        private void AppStartup(object sender, StartupEventArgs e)
        {
            // A path resolved against the application's base directory.
            _notifyIcon.Icon = new Drawing.Icon(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", "sam.ico"));
            _notifyIcon.Text = "Software Manager";
            _notifyIcon.Visible = true;
            _notifyIcon.Click += new EventHandler(NotifyIcon_Click);            

            // The main window opens only when an accepted terms version is recorded and exactly
            // equals the app's current one, compared case-sensitively; an accepted "2" against a
            // current "3", or a blank accepted value, shows the terms dialog instead.
            if (!string.IsNullOrWhiteSpace(UserProfile.CultureSetting.AcceptedSoftwareTermsVersion) && UserProfile.CultureSetting.AcceptedSoftwareTermsVersion.Equals(UserProfile.CultureSetting.AppSoftwareTermsVersion))
            {
                var _Mainwindow = new MainWindow();
                _Mainwindow.Show();
            }
            else
            {
                var accpetTermsDialog = new SoftwareTermsDialog();
                accpetTermsDialog.Show();
            }
        }

        private void NotifyIcon_Click(object sender, EventArgs e)
        {
            // WPF assigns Application.MainWindow to the first window created, so a click restores
            // whichever window AppStartup opened.
            this.MainWindow.WindowState = WindowState.Normal;
            this.MainWindow.Activate();            
        }

        /// <summary>
        /// Collects every Evvedor.*.exe from both service folders and stops at the first one that
        /// fails a check, logging it and requesting shutdown; if either folder does not exist,
        /// Directory.GetFiles throws out of this method.
        /// </summary>
        private void ValidateAssembly()
        {
            bool fileValidationSucceeded = true;
            // The service folders are found by replacing "App" in the last folder name of the
            // install path with "Svc" and "NextGenService".
            string installDirectory = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location);
            Version productVersion = new VersionUtility().ProductVersion;
            string svcDirectory = Path.Combine(Path.GetDirectoryName(installDirectory), Path.GetFileName(installDirectory).Replace("App", "Svc"));
            string nextgenServicesDirectory = Path.Combine(Path.GetDirectoryName(installDirectory), Path.GetFileName(installDirectory).Replace("App", "NextGenService"));
            string[] allFiles = Directory.GetFiles(svcDirectory, "Evvedor.*.exe")
                                .Union(Directory.GetFiles(nextgenServicesDirectory, "Evvedor.*.exe"))
                                .ToArray();

            foreach (var file in allFiles)
            {
                // A missing or unparsable FileVersion leaves fileVersion null, which skips the
                // version check but still requires a valid certificate.
                Version.TryParse(FileVersionInfo.GetVersionInfo(file).FileVersion, out var fileVersion);

                // Only major versions are compared: with product 4.x, a 3.9 file fails while 4.0
                // or 5.1 passes.
                if (fileVersion != null && fileVersion.Major < productVersion.Major)
                {
                    logWriter.Error("SwmApiClient", $"Incompatible file Detected, installed version {fileVersion.Major}, Software Manager version is {productVersion.Major}.");
                    fileValidationSucceeded = false;
                    break;
                }

                if (!EvvedorCertificateValidator.ValidateCertificate(file))
                {
                    logWriter.Error("SwmApiClient", "Assembly validation failed for {0}", file);
                    fileValidationSucceeded = false;
                    break;
                }
            }

            if (!fileValidationSucceeded)
            {
                System.Windows.Application.Current.Shutdown();
            }
        }
    }
}
