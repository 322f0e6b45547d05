/*
 * Shows the notice that follows an offline deactivation: the constructor centers the window over
 * the main window and binds a view model holding the product name and the license release file's
 * path and name, and one click handler expands more instructions while hiding its own link.
 */
using System.Windows;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
	public partial class OfflineDeactivateNotificationDialog : Window
	{
		public OfflineDeactivateNotificationDialog(string productName, string licenseReleaseFilePath, string licenseReleaseFileName)
		{
			InitializeComponent();
			WindowStartupLocation = WindowStartupLocation.CenterOwner;
			Owner = Application.Current.MainWindow;
			var viewModel = new OfflineDeactivateNotificationDialogViewModel
			{
				ProductName = productName,
				LicenseReleaseFilePath = licenseReleaseFilePath,
				LicenseReleaseFileName = licenseReleaseFileName
			};
			DataContext = viewModel;
			if (viewModel.CloseDialogBox == null)
			{
				viewModel.CloseDialogBox = Close;
			}
		}

		private void ShowOfflineDeactivationContent(object sender, RoutedEventArgs eventArgs)
		{
			DeactivateProductDialogContent3.Visibility = Visibility.Visible;
			MoreHyperLink1.Visibility = Visibility.Collapsed;
		}
	}
}
