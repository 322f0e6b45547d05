/*
 * Code-behind that centres the dialog on the main window, binds it to a view model built from the
 * given product update, and gives that view model the window's Close unless it already has a close
 * action.
 */
using System.Windows;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Shows the marketing note of a product update.
    /// </summary>
    public partial class MarketingNoteDialog : Window
    {
        public MarketingNoteDialog(ProductUpdateViewDetails productUpdate)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new MarketingNoteDialogViewModel(productUpdate);
            DataContext = viewModel;
            if (viewModel.CloseDialogBox == null)
            {
                viewModel.CloseDialogBox = Close;
            }
        }
    }
}
