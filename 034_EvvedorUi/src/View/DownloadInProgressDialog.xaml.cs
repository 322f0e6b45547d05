/*
 * Sets up the download-in-progress window with a parameterless DownloadInProgressDialogViewModel.
 * The outcome is read from that view model rather than from Window's boolean result.
 */
using Evvedor.Ui.ViewModel;
using System.Windows;

namespace Evvedor.Ui.View
{

    /// <summary>
    /// Interaction logic for DownloadInProgressDialog.xaml
    /// </summary>
    public partial class DownloadInProgressDialog : Window
    {
        public DownloadInProgressDialog()
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;

            var dataContext = new DownloadInProgressDialogViewModel();
            DataContext = dataContext;
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }

        /// <summary>
        /// Hides Window.DialogResult, so callers holding only a Window see the bool? instead. The
        /// cast fails if DataContext is no longer this view model type.
        /// </summary>
        public DownloadInProgressDialogResult DialogResult
        {
            get
            {
                return ((DownloadInProgressDialogViewModel)DataContext).DialogResult;
            }
        }
    }
}
