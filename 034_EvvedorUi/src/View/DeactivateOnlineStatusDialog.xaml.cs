/*
 * Sets up the online deactivation status window for a collection of DeactivateModel items. It
 * centers the window on the main window and binds it to a DeactivateOnlineStatusViewModel.
 */
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;
using System.Collections.ObjectModel;
using System.Windows;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for DeactivateOnlineStatusDialog.xaml
    /// </summary>
    public partial class DeactivateOnlineStatusDialog : Window
    {

        public DeactivateOnlineStatusDialog(ObservableCollection<DeactivateModel> item)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            // The caller's collection reference is passed on without being copied here, so later
            // changes the caller makes to it can reach the view model.
            var dataContext = new DeactivateOnlineStatusViewModel(item);
            DataContext = dataContext;
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }

        }

    }
}
