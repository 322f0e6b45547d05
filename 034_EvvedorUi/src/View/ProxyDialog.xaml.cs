/*
 * Code-behind that binds the dialog to a view model built from the requester and URL, and lets
 * that view model cancel by closing the window.
 */
using System.Windows;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Asks for the proxy user name and password.
    /// </summary>
    public partial class ProxyDialog : Window
    {
        public ProxyDialog(ProxyRequester proxyRequester, string url)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new ProxyDialogViewModel(proxyRequester, url);
            DataContext = viewModel;
            if (viewModel.CancelDialogBox == null)
            {
                viewModel.CancelDialogBox = Close;
            }
        }

        /// <summary>
        /// The secure password is pushed to the view model on every change, because
        /// PasswordBox.Password is not a dependency property and cannot be bound.
        /// </summary>
        private void PasswordBox_OnPasswordChanged(object sender, RoutedEventArgs e)
        {
            ((ProxyDialogViewModel)DataContext).Password = PasswordBox.SecurePassword;
        }
    }
}
