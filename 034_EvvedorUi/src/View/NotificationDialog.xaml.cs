/*
 * Shows a modal message window over whichever window is in front. Both constructors make the owner
 * the main window's first owned window, or the main window itself when it owns none, then bind a
 * NotificationDialogViewModel built from the title, the content and a dialog type, which the
 * two-argument form fixes to Info. ShowMessage is the call that displays it.
 */
using System;
using System.Windows;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
	public partial class NotificationDialog : Window
	{
		public NotificationDialog(string dialogTitle, string dialogContent, UiHelper.DialogType dialogType)
		{
			InitializeComponent();
			WindowStartupLocation = WindowStartupLocation.CenterOwner;
            
            // Any exception while reading the owned windows falls back to the main window as
            // owner.
            try
            {
                Owner = Application.Current.MainWindow.OwnedWindows.Count > 0 ? Application.Current.MainWindow.OwnedWindows[0] : Application.Current.MainWindow;
            }
            catch (Exception)
            {
                Owner = Application.Current.MainWindow;
            }

			var viewModel = new NotificationDialogViewModel(dialogTitle, dialogContent, dialogType);
			DataContext = viewModel;
			if (viewModel.CloseDialogBox == null)
			{
				viewModel.CloseDialogBox = Close;
			}
		}

		public NotificationDialog(string dialogTitle, string dialogContent)
		{
			InitializeComponent();
			WindowStartupLocation = WindowStartupLocation.CenterOwner;
			Owner = Application.Current.MainWindow.OwnedWindows.Count > 0? Application.Current.MainWindow.OwnedWindows[0] : Application.Current.MainWindow;
			var viewModel = new NotificationDialogViewModel(dialogTitle, dialogContent, UiHelper.DialogType.Info);
			DataContext = viewModel;
			if (viewModel.CloseDialogBox == null)
			{
				viewModel.CloseDialogBox = Close;
			}
		}

		public void ShowMessage()
		{
			// ApplyDisabledLook has to run before ShowDialog, which blocks until this window
			// closes.
			AdornSetter.ApplyDisabledLook();
			ShowDialog();
		}
	}
}
