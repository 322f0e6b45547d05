/*
 * Shows a machine tag response through a view model in a dialog centered over the main window, and
 * the view model closes it via the window's Close method. On close, the handler unsubscribes
 * itself and clears the data context.
 */
using System;
using System.Windows;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for MachineTagDialog.xaml
    /// </summary>
    public partial class MachineTagDialog
    {
        public MachineTagDialog(GetMachineTagResponse machineTagResponse)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var onlineActivateDialogViewModel = new MachineTagDialogViewModel(machineTagResponse);
            DataContext = onlineActivateDialogViewModel;
            if (onlineActivateDialogViewModel.CloseDialogBox == null)
            {
                onlineActivateDialogViewModel.CloseDialogBox = Close;
            }
        }

        private void MachineTagDialog_OnClosed(object sender, EventArgs e)
        {
            // Removing the handler and clearing DataContext drops the closed window's links to
            // this handler and to the view model.
            Closed -= MachineTagDialog_OnClosed;
            DataContext = null;
        }

        private void MachineTagDialog_OnLoaded(object sender, RoutedEventArgs e)
        {
            // The handler only unsubscribes itself, so it does nothing beyond running once.
            Loaded -= MachineTagDialog_OnLoaded;
        }
    }
}
