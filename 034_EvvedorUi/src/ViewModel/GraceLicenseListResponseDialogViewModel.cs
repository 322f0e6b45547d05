/*
 * Backs a dialog that lists feature inventories. The constructor keeps the given collection and
 * wires the close command. Running that command invokes the CloseDialogBox callback the view
 * assigns, then calls AdornSetter.RemoveDisabledLook.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Input;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Model;
using Evvedor.Ui.Utility;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Shows, per feature, whether its grace period started.
    /// </summary>
    public class GraceLicenseListResponseDialogViewModel : ViewModelBase
    {
        public GraceLicenseListResponseDialogViewModel(ObservableCollection<FeatureInventory> featureInventories, IDictionary<string, StackableQuantity> cacheData)
        {
            this.FeatureInventories = featureInventories;
            this.CloseDialogCommand = new BaseCommand(this.CloseDialog);
        }

        public ObservableCollection<FeatureInventory> FeatureInventories { get; }

        /// <summary>
        /// Must be set before CloseDialogCommand executes, because CloseDialog invokes it directly.
        /// </summary>
        public Action CloseDialogBox { get; set; }

        public ICommand CloseDialogCommand { get; }

        private void CloseDialog(object sender)
        {
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
    }
}
