/*
 * Code-behind that binds the dialog to a view model holding the failed products, and lets that
 * view model close the window.
 */
using System.Collections.Generic;
using System.Windows;
using Evvedor.Ui.ExternalInterface.Updates.Models;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Lists the products whose scheduled update check failed.
    /// </summary>
    public partial class UpdateErrorDetailsDialog : Window
    {
        public UpdateErrorDetailsDialog(List<Product> errorUpdateProducts)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new UpdateErrorDetailsDialogViewModel { ErrorUpdateProducts = errorUpdateProducts };
            DataContext = viewModel;
            if (viewModel.CloseDialogBox == null)
            {
                viewModel.CloseDialogBox = Close;
            }
        }

        /// <summary>
        /// Hides Window.DialogResult: after the dialog closes, the caller reads the answer the view
        /// model stored, not WPF's bool? result.
        /// </summary>
        public new UpdateErrorDetailsDialogResult DialogResult => ((UpdateErrorDetailsDialogViewModel)DataContext).DialogResult;
    }
}
