using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Model;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Shows the outcome of each licence of an online deactivation.
    /// </summary>
    public class DeactivateOnlineStatusViewModel : ViewModelBase
    {
        public DeactivateOnlineStatusViewModel(ObservableCollection<DeactivateModel> items)
        {
            this.DeactivateInventoryStatus = items;
            this.CloseDialogCommand = new BaseCommand(this.CloseDialog);
        }

        public ObservableCollection<DeactivateModel> DeactivateInventoryStatus { get; }

        public Action CloseDialogBox { get; set; }

        public ICommand CloseDialogCommand { get; }

        private void CloseDialog(object sender)
        {
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
    }

    /// <summary>
    /// Shows the outcome of an offline deactivation and the release file written for it.
    /// </summary>
    public class DeactivateOfflineStatusViewModel : DeactivateOnlineStatusViewModel
    {
        public DeactivateOfflineStatusViewModel(DeactivateModel deactivateModel, string filePath)
            : base(new ObservableCollection<DeactivateModel> { deactivateModel })
        {
            this.FilePath = filePath;
        }

        public string FilePath { get; }
    }
}
