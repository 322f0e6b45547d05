/*
 * Code-behind for a yes/no dialog whose answer is kept in its own DialogResult property rather
 * than in WPF's bool? one. Closing any way other than the Yes button leaves the answer No.
 */
using System.Windows;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Asks whether a changed online licensing connection is to be saved.
    /// </summary>
    public partial class ConnectionChangedInfoDialog : Window
    {
        public ConnectionChangedInfoDialog()
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            // Owned by the first window the main window owns, if there is one, so the dialog sits
            // over that window rather than behind it.
            Owner = Application.Current.MainWindow.OwnedWindows.Count > 0 ? Application.Current.MainWindow.OwnedWindows[0] : Application.Current.MainWindow;
        }

        public new ConnectionChangedInfoDialogResult DialogResult { get; private set; } = ConnectionChangedInfoDialogResult.No;

        private void YesButton_OnClick(object sender, RoutedEventArgs e)
        {
            DialogResult = ConnectionChangedInfoDialogResult.Yes;
            Close();
        }

        private void NoButton_OnClick(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
