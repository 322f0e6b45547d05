/*
 * Shows a list of activation preview responses for a base product name through a view model. The
 * dialog is centered over the main window, and the view model closes it through the window's Close
 * method.
 */
using System.Collections.Generic;
using System.Windows;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for OnlineActivateProductKeyListDialog.xaml
    /// </summary>
    public partial class OnlineActivateProductKeyListDialog
    {
        public OnlineActivateProductKeyListDialog(List<ActivatePreviewResponse> productKeysList, string baseProdName)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;

            var onlineActivateProductKeyListDialogViewModel = new OnlineActivateProductKeyListDialogViewModel(productKeysList, baseProdName);
            DataContext = onlineActivateProductKeyListDialogViewModel;
            // If the view model already holds a close action, that action is left in place and
            // Close is not assigned.
            if (onlineActivateProductKeyListDialogViewModel.CloseDialogBox == null)
            {
                onlineActivateProductKeyListDialogViewModel.CloseDialogBox = Close;
            }
        }
    }
}
