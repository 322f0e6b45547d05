/*
 * Sets up the grace license details window. It binds the window to a
 * GraceLicenseViewDetailsDialogViewModel built from the selected license inventory and centers the
 * window on the main window.
 */
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;
using System.Windows;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for GraceLicenseViewDetailsDialog.xaml
    /// </summary>
    public partial class GraceLicenseViewDetailsDialog : Window
    {
        public GraceLicenseViewDetailsDialog(LicenseInventory selectedFeature)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var dataContext = new GraceLicenseViewDetailsDialogViewModel(selectedFeature);
            DataContext = dataContext;
            // The view model closes the window through this delegate; one it assigned itself is
            // left in place.
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }

    }
}
