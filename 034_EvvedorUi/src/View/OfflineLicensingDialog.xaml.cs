/*
 * Hosts the offline licensing dialog for an ActionType and a DeactivateModel, both passed straight
 * to OfflineLicensingDialogViewModel. The code-behind only adds text-box conveniences for the
 * licensing portal address and a link that reveals the address and its label.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    internal partial class OfflineLicensingDialog : Window
    {
        public OfflineLicensingDialog(ActionType actionType, DeactivateModel deactivate)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new OfflineLicensingDialogViewModel(actionType, deactivate);
            DataContext = viewModel;
            if (viewModel.CloseDialogBox == null)
            {
                viewModel.CloseDialogBox = Close;
            }
        }

        private void LicensePortAddress_OnContextMenuClosing(object sender, ContextMenuEventArgs e)
        {
            // The as-cast gives null for a sender that is not a TextBox, and the handler then does
            // nothing; otherwise closing the context menu leaves the text unselected.
            var tBox = sender as TextBox;
            if (tBox != null) tBox.SelectionLength = 0;
        }

        private void LicensePortAddress_OnMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var tBox = sender as TextBox;
            if (tBox != null) tBox.SelectAll();
        }

        private void ShowPortalAddressHyperlink_OnClick(object sender, RoutedEventArgs e)
        {
            LicensingPortalAddressLabel.Visibility = Visibility.Visible;
            LicensingPortalAddress.Visibility = Visibility.Visible;
            // The link collapses itself once the address is shown, and nothing here makes it
            // visible again.
            ShowPortalAddressHyperlink.Visibility = Visibility.Collapsed;
        }
    }
}
