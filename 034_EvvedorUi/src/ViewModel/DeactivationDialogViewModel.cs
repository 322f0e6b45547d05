/*
 * Lets the user pick online or offline deactivation for one licence inventory entry. Each choice
 * closes this dialog first, then opens the matching selection dialog modally for the entry's base
 * product name. Closing without a choice also removes the disabled look set through AdornSetter.
 */
using System;
using System.Windows.Input;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Model;
using Evvedor.Ui.View;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Asks how the licences of a product are to be deactivated: online, or offline with a
    /// release file or permission.
    /// </summary>
    public class DeactivationDialogViewModel : ViewModelBase
    {
        public DeactivationDialogViewModel(LicenseInventory license)
        {
            this.License = license;
            this.CloseDeactivationDialogCommand = new BaseCommand(this.CloseDeactivationDialog);
            this.OnlineDeactivationCommand = new BaseCommand(this.OpenOnlineDeactivation);
            this.OfflineDeactivationCommand = new BaseCommand(this.OpenOfflineDeactivation);
        }

        public LicenseInventory License { get; }

        /// <summary>
        /// Yields null when License is null, instead of throwing.
        /// </summary>
        public string ProductName => this.License?.Product;

        /// <summary>
        /// Read from the user profile on each access, not cached.
        /// </summary>
        public bool IsOnlineLicensingEnabled => UserProfile.IsOnlineLicensingEnabled;

        public Action CloseDialogBox { get; set; }

        public ICommand CloseDeactivationDialogCommand { get; }

        public ICommand OnlineDeactivationCommand { get; }

        public ICommand OfflineDeactivationCommand { get; }

        private void CloseDeactivationDialog(object sender)
        {
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }

        private void OpenOnlineDeactivation(object sender)
        {
            // RemoveDisabledLook is not called on this path, so the disabled look stays while the
            // selection dialog is open.
            this.CloseDialogBox();
            new DeactivateOnlineSelectionDialog(this.License.BaseProductName).ShowDialog();
        }

        private void OpenOfflineDeactivation(object sender)
        {
            this.CloseDialogBox();
            new DeactivateOfflineSelectionDialog(this.License.BaseProductName).ShowDialog();
        }
    }
}
