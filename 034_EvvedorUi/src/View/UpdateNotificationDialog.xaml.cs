/*
 * Code-behind that centres the dialog on the main window, binds it to a view model carrying the
 * given product update, and lets that view model close the window through the Close action it is
 * handed.
 */
using System.Windows;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Offers the newer Software Manager: download, then install.
    /// </summary>
    public partial class UpdateNotificationDialog : Window
    {
        public UpdateNotificationDialog(ProductUpdateViewDetails productUpdate)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new UpdateNotificationDialogViewModel { Product = productUpdate };
            DataContext = viewModel;
            if (viewModel.CloseDialogBox == null)
            {
                viewModel.CloseDialogBox = Close;
            }
        }
    }
}
