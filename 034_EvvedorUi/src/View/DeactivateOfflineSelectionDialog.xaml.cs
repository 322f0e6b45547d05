/*
 * Sets up the offline deactivation selection window. The constructor loads the XAML, centers the
 * window on the application's main window, and binds it to a new
 * DeactivateOfflineSelectionViewModel built from the product name.
 */
namespace Evvedor.Ui.View
{
    using Evvedor.Ui.ViewModel;
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for DeactivateOfflineSelectionDialog.xaml
    /// </summary>
    public partial class DeactivateOfflineSelectionDialog : Window
    {
        public DeactivateOfflineSelectionDialog(string baseProductName)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            // Application.Current.MainWindow is read here, so construct this window on the UI
            // thread.
            Owner = Application.Current.MainWindow;

            var dataContext = new DeactivateOfflineSelectionViewModel(baseProductName);
            DataContext = dataContext;

            // The view model closes this window through this delegate; one it has already set is
            // kept.
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }
    }
}
