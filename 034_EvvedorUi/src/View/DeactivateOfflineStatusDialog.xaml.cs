/*
 * Sets up the offline deactivation status window. It passes the deactivation model and file path
 * unchanged to DeactivateOfflineStatusViewModel, which becomes the binding source.
 */
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;
using System.Windows;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for DeactivateOfflineStatusDialog.xaml
    /// </summary>
    public partial class DeactivateOfflineStatusDialog : Window
    {
        public DeactivateOfflineStatusDialog(DeactivateModel deactivateModel, string filePath)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            // Owner must be set before the window is shown for CenterOwner to take effect, which
            // the constructor guarantees.
            Owner = Application.Current.MainWindow;
            var dataContext = new DeactivateOfflineStatusViewModel(deactivateModel, filePath);
            DataContext = dataContext;
            // The view model calls this delegate to close the window; any delegate it already set
            // is kept.
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }

    }
}
