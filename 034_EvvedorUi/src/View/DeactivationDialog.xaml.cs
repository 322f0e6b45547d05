/*
 * Binds the deactivation window to a DeactivationDialogViewModel built from one license and lets
 * that view model close the window. Two click handlers expand content sections that start out
 * collapsed.
 */
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;
using System.Windows;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for DeactivationDialog.xaml
    /// </summary>
    public partial class DeactivationDialog : Window
    {
        public DeactivationDialog(LicenseInventory license)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var dataContext = new DeactivationDialogViewModel(license);
            DataContext = dataContext;
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }

        /// <summary>
        /// Shows the online content panel and collapses the link that opened it, so the link can be
        /// used only once while this window is open.
        /// </summary>
        private void ShowOnlineDeactivationContent(object sender, RoutedEventArgs eventArgs)
        {
            DeactivateProductDialogContent3.Visibility = Visibility.Visible;
            MoreHyperLink1.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// Does the same for the offline panel and its own link; the two sections expand
        /// independently of each other.
        /// </summary>
        private void ShowOfflineActivationContent(object sender, RoutedEventArgs eventArgs)
        {
            DeactivateProductDialogContent5.Visibility = Visibility.Visible;
            MoreHyperLink2.Visibility = Visibility.Collapsed;
        }

    }
}
