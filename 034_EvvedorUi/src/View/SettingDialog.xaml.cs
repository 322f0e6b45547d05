/*
 * Code-behind that centres the dialog on the main window, binds it to a new settings view model
 * and hands that view model the window's Close as its way to shut the dialog.
 */
using System.Windows;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Settings: language, proxy and online licensing connection options.
    /// </summary>
    public partial class SettingDialog : Window
    {
        public SettingDialog()
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new SettingDialogViewModel();
            DataContext = viewModel;
            if (viewModel.CloseDialogBox == null)
            {
                viewModel.CloseDialogBox = Close;
            }
        }
    }
}
