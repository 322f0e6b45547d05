/*
 * Sets up the download cancel prompt, bound to a DownloadCancelDialogViewModel built from the
 * product display name. The prompt's outcome is exposed through the view model's result rather
 * than Window's boolean one.
 */
using Evvedor.Ui.ViewModel;
using System.Windows;

namespace Evvedor.Ui.View
{

    /// <summary>
    /// Interaction logic for DownloadCancelDialog.xaml
    /// </summary>
    public partial class DownloadCancelDialog : Window
    {
        public DownloadCancelDialog(string baseProductDisplayName)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var dataContext = new DownloadCancelDialogViewModel(baseProductDisplayName);
            DataContext = dataContext;
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }

        /// <summary>
        /// Hides Window.DialogResult (a bool?), so the result can be read only through a
        /// DownloadCancelDialog reference. The cast fails if DataContext has been replaced by
        /// another type.
        /// </summary>
        public DownloadCancelDialogResult DialogResult
        {
            get
            {
                return ((DownloadCancelDialogViewModel)DataContext).DialogResult;
            }
        }

    }

}
