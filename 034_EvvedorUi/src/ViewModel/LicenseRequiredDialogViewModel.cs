/*
 * Holds the Yes or No answer to a license-required prompt and offers a link to an upgrade page in
 * the system browser. DialogResult starts as No, so a window closed without either button reports
 * No. Each button sets the result, then closes the window through the view-assigned CloseDialogBox
 * action and removes the disabled look.
 */
using System;
using System.Windows.Input;
using System.Diagnostics;
using Evvedor.Common.Logging;
using Evvedor.Ui.ViewModel;
using Evvedor.Ui.AdornDecorator;

namespace Evvedor.Ui.ViewModel
{
    public class LicenseRequiredDialogViewModel : ViewModelBase
    {
        public LicenseRequiredDialogViewModel()
        {
            InitializeBaseCommand();

            DialogResult = LicenseRequiredDialogResult.No;
        }

        public LicenseRequiredDialogResult DialogResult
        {
            get;
            set;
        }

        public Action CloseDialogBox
        {
            get;
            set;
        }

        public ICommand YesCommand
        {
            get;
            private set;
        }

        public ICommand NoCommand
        {
            get;
            private set;
        }

        public ICommand OpenLicenseRequiredUrlInBrowserCommand
        {
            get;
            set;
        }

        private void InitializeBaseCommand()
        {
            this.YesCommand = new BaseCommand(this.OnYesClicked);
            this.NoCommand = new BaseCommand(this.OnNoClicked);
            this.OpenLicenseRequiredUrlInBrowserCommand = new BaseCommand(this.OpenLicenseRequiredUrlInBrowser);
        }

        private void OnNoClicked(object argument)
        {
            DialogResult = LicenseRequiredDialogResult.No;

            this.CloseLicenseRequiredDialog();
        }

        private void OnYesClicked(object argument)
        {
            DialogResult = LicenseRequiredDialogResult.Yes;

            this.CloseLicenseRequiredDialog();
        }

        private void CloseLicenseRequiredDialog()
        {
            // CloseDialogBox is invoked without a null check, so the view must set it before
            // either button is used.
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }

        private void OpenLicenseRequiredUrlInBrowser(object sender)
        {
            OpenUrlInSystemBrowser("https://www.vendor.example/campaign/upgrade");
        }

        private void OpenUrlInSystemBrowser(string url)
        {
            // A blank or whitespace address does nothing, and any exception from Process.Start is
            // swallowed, so a failed launch shows no error.
            if (string.IsNullOrWhiteSpace(url))
            {
                return;
            }

            try
            {
                Process.Start(url);
            }
            catch (Exception)
            {
            }
        }
    }
}
