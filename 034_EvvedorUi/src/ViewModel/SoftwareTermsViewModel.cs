/*
 * Runs the software terms prompt. Accepting logs the Windows account name and terms version, saves
 * that version, and replaces this dialog with a new MainWindow. Declining logs the same details
 * and shuts the application down. The other commands open the terms PDF or web page, or copy the
 * web address to the clipboard, and ignore failures. The About dialog view model derives from this
 * class, so its construction also wires these commands.
 */
using System;
using System.Diagnostics;
using System.Security.Principal;
using System.Windows;
using System.Windows.Input;
using Evvedor.Ui.Utility;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.ViewModel
{
    using CultureSettings;

    public class SoftwareTermsViewModel : ViewModelBase
    {
        public SoftwareTermsViewModel()
        {
            InitializeBaseCommand();
        }

        /// <summary>
        /// Set by the view; the accept command invokes it without a null check, after the main
        /// window is shown.
        /// </summary>
        public Action CloseDialogBox
        {
            get;
            set;
        }

        /// <summary>
        /// Evaluated on every access rather than cached.
        /// </summary>
        private string LoggedInUser => WindowsIdentity.GetCurrent().Name;

        public ICommand CopySoftwareTermsWebsiteAddressToClipboardCommand
        {
            get;
            private set;
        }

        public ICommand OpenSoftwareTermsPdfFileCommand
        {
            get;
            set;
        }

        public ICommand OpenSoftwareTermsWebsiteCommand
        {
            get;
            set;
        }

        public ICommand SoftwareTermsAcceptCommand
        {
            get;
            set;
        }

        public ICommand SoftwareTermsDeclineCommand
        {
            get;
            set;
        }
        private void InitializeBaseCommand()
        {
            this.CopySoftwareTermsWebsiteAddressToClipboardCommand = new BaseCommand(this.CopySoftwareTermsWebsiteAddressToClipboard);
            this.OpenSoftwareTermsPdfFileCommand = new BaseCommand(this.OpenSoftwareTermsPdfFile);
            this.OpenSoftwareTermsWebsiteCommand = new BaseCommand(this.OpenSoftwareTermsWebsite);
            this.SoftwareTermsAcceptCommand = new BaseCommand(this.OnAccept);
            this.SoftwareTermsDeclineCommand = new BaseCommand(this.OnDecline);
        }

        private void OnAccept(object sender)
        {
            UiHelper.SetBusyState();

            // The version is read once from a single CultureSetting, so the logged value and the
            // saved value match.
            CultureSetting cultureSetting = new CultureSetting();
            string softwareTermsVersion = cultureSetting.AppSoftwareTermsVersion;
            LogWriter.Info("SoftwareTermsViewModel.OnAccept",
                $"{this.LoggedInUser} accepted the Software Terms ({softwareTermsVersion})");
            try
            {
                // A failed save is swallowed, and the main window still opens.
                cultureSetting.SaveAcceptedSoftwareTermsVersion(softwareTermsVersion);
            }
            catch (Exception)
            {
            }

            var mainWindow = new MainWindow();
            // The new window becomes the application's main window and is shown before this dialog
            // closes, so a window stays open at every step.
            Application.Current.MainWindow = mainWindow;
            mainWindow.Show();
            this.CloseDialogBox();
        }

        private void OnDecline(object sender)
        {
            UiHelper.SetBusyState();

            string softwareTermsVersion = new CultureSetting().AppSoftwareTermsVersion;
            LogWriter.Info(
                "SoftwareTermsViewModel.OnDecline",
                $"{this.LoggedInUser} declined the Software Terms ({softwareTermsVersion})");

            // Shutdown ends the application before any main window is created.
            Application.Current.Shutdown();
        }

        private void OpenSoftwareTermsPdfFile(object sender)
        {
            try
            {
                PdfHelper.OpenTermsAndConditionFile();
            }
            catch (Exception ex)
            {
                // A failure to open the PDF is only traced; the user sees nothing.
                LogWriter.Trace("MainViewModel.OpenTermsAndConditionWindow", ex.Message);
            }
            
        }

        private void OpenSoftwareTermsWebsite(object sender)
        {
            try
            {
                Process.Start("http://www.vendor.example/legal/digital");
            }
            catch (Exception)
            {
            }
        }

        private void CopySoftwareTermsWebsiteAddressToClipboard(object sender)
        {
            try
            {
                // If setting the clipboard fails, for example while another process holds it open,
                // the handler falls back to writing empty text.
                Clipboard.SetText("http://www.vendor.example/legal/digital");
            }
            catch (Exception)
            {
                // If the first SetText threw, this call may throw too; that failure is ignored.
                try
                {
                    Clipboard.SetText(string.Empty);
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
