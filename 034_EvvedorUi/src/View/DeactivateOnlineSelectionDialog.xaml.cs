/*
 * Sets up the online deactivation selection window. It centers the window on the main window and
 * binds it to a DeactivateOnlineSelectionViewModel made from the product name.
 */
namespace Evvedor.Ui.View
{
    using Evvedor.Ui.ViewModel;
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for DeactivateOnlineSelectionDialog.xaml
    /// </summary>
    public partial class DeactivateOnlineSelectionDialog : Window
    {
        public DeactivateOnlineSelectionDialog(string baseProductName)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;

            var dataContext = new DeactivateOnlineSelectionViewModel(baseProductName);
            DataContext = dataContext;

            // Lets the view model close this window through its own command logic unless it
            // already set its own close delegate.
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }
    }
}
