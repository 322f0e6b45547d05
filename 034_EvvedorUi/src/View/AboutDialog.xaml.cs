/*
 * Code-behind that centres the dialog on the main window, binds it to a new view model and hands
 * that view model the window's Close so the view model can shut it.
 */
using System.Windows;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Shows the versions and the licensing portal address.
    /// </summary>
    public partial class AboutDialog : Window
    {
        public AboutDialog()
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new AboutDialogViewModel();
            DataContext = viewModel;
            if (viewModel.CloseDialogBox == null)
            {
                viewModel.CloseDialogBox = Close;
            }
        }
    }
}
