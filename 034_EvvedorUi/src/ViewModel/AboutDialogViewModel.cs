using System;
using System.Diagnostics;
using System.Windows.Input;
using System.Windows.Media.Effects;
using System.Windows;
using Evvedor.Ui.Constants;
using Evvedor.Ui.Model;
using Evvedor.Ui.View;
using Evvedor.Ui.ViewModel;
using Evvedor.Ui.AdornDecorator;
using System.Security.Principal;

namespace Evvedor.Ui.ViewModel
{
    using Utility;
    using TimerServiceControl;

    public class AboutDialogViewModel : SoftwareTermsViewModel
    {
        public AboutDialogViewModel()
        {
            InitializeBaseCommand();

            SMInstalledVersion = new VersionUtility().InstalledSMVersion.ToString();
            SMUiVersion = Convert.ToString(new VersionUtility().ProductVersion);

            LicensingPortalAddress = SamConstants.LicensingPortalAddress;
            JalberioCopyright = SamConstants.JalberioCopyright;
            LicensePortalTitle = "License Portal";
            ApplicationTitle = "Software Manager";
        }

        public ICommand CloseAboutDialogCommand
        {
            get;
            private set;
        }

        public ICommand CopyLicensePortalAddressToClipboardCommand
        {
            get;
            private set;
        }

        public ICommand OpenLicensePortalCommand
        {
            get;
            private set;
        }

        public string SMInstalledVersion
        {
            get;
            set;
        }

        public string SMUiVersion
        {
            get;
            set;
        }

        public string JalberioCopyright
        {
            get;
            set;
        }

        public string LicensingPortalAddress
        {
            get;
            set;
        }

        public string LicensePortalTitle
        {
            get;
            set;
        }

        public string ApplicationTitle
        {
            get;
            set;
        }

        private void CloseAboutDialog(object sender)
        {
            // The steps run in order: close the window through the view's action, remove the
            // disabled look from the rest of the UI, then run whatever refresh the timer service
            // has pending.
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
            TimerService.ExecutePendingRefresh();
        }

        private void InitializeBaseCommand()
        {
            this.CloseAboutDialogCommand = new BaseCommand(this.CloseAboutDialog);
            this.OpenLicensePortalCommand = new BaseCommand(this.OpenLicensePortal);
            this.CopyLicensePortalAddressToClipboardCommand = new BaseCommand(this.CopyLicensePortalAddressToClipboard);
        }

        private void OpenLicensePortal(object sender)
        {
            try
            {
                // Any exception from starting the address is swallowed, so a failure leaves the
                // dialog open with no error shown.
                Process.Start(this.LicensingPortalAddress);
            }
            catch (Exception)
            {
            }
        }

        private void CopyLicensePortalAddressToClipboard(object sender)
        {
            try
            {
                // If setting the clipboard fails, for example while another process holds it open,
                // a second attempt writes empty text, and a failure there is ignored too.
                Clipboard.SetText(this.LicensingPortalAddress);
            }
            catch (Exception)
            {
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
