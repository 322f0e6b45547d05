using System.Windows;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Accepts or declines the software terms; accepting opens the main window.
    /// </summary>
    public partial class SoftwareTermsDialog : Window
    {
        public SoftwareTermsDialog()
        {
            InitializeComponent();

            var viewModel = new SoftwareTermsViewModel();
            DataContext = viewModel;
            if (viewModel.CloseDialogBox == null)
            {
                viewModel.CloseDialogBox = Close;
            }
        }
    }
}
