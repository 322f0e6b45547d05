/*
 * Builds the activation dialog: the constructor centers the window over the application's main
 * window, fills a new ActivationDialogViewModel with the feature and base-product details and
 * binds it as DataContext. Two click handlers each reveal one more block of content and collapse
 * the link that revealed it, one for online and one for offline activation.
 */
using System.Windows;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
	public partial class ActivationDialog : Window
	{
		public ActivationDialog(string featureName, string featureVersion, string displayName, string baseProductName, string baseProductVersion, bool isBaseProductAction, string baseProductDisplayName)
		{
			InitializeComponent();
			WindowStartupLocation = WindowStartupLocation.CenterOwner;
			Owner = Application.Current.MainWindow;
			var viewModel = new ActivationDialogViewModel
			{
				FeatureName = featureName,
				FeatureVersion = featureVersion,
				DisplayFeatureName = displayName,
				BaseProductName = baseProductName,
				BaseProductVersion = baseProductVersion,
				IsBaseProductAction = isBaseProductAction,
				BaseProductDisplayName = baseProductDisplayName
			};
			DataContext = viewModel;
			// A close delegate that the view model already holds is kept; only when none is set
			// does the view model get this window's Close.
			if (viewModel.CloseDialogBox == null)
			{
				viewModel.CloseDialogBox = Close;
			}
		}
        
		private void ShowOnlineActivationContent(object sender, RoutedEventArgs eventArgs)
		{
			ActivateProductDialogContent3.Visibility = Visibility.Visible;
			MoreHyperLink1.Visibility = Visibility.Collapsed;
		}

		private void ShowOfflineActivationContent(object sender, RoutedEventArgs eventArgs)
		{
			ActivateProductDialogContent5.Visibility = Visibility.Visible;
			MoreHyperLink2.Visibility = Visibility.Collapsed;
		}
	}
}
