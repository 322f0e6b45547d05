/*
 * View model for a dialog that lists products whose update failed and offers Retrieve and Close
 * commands. Each command records its choice in DialogResult, then invokes the CloseDialogBox
 * action and calls AdornSetter.RemoveDisabledLook. DialogResult starts as Close, so it reads Close
 * unless the Retrieve command has run. CloseDialogBox is invoked without a null check, so it has
 * to be assigned before either command runs.
 */
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ExternalInterface.Updates.Models;
using System;
using System.Collections.Generic;
using System.Windows.Input;

namespace Evvedor.Ui.ViewModel
{
    class UpdateErrorDetailsDialogViewModel : ViewModelBase
    {
        private List<Product> errorUpdateProducts = new List<Product>();
        public UpdateErrorDetailsDialogViewModel()
        {
            InitializeBaseCommand();
            DialogResult = UpdateErrorDetailsDialogResult.Close;
        }

        public String DialogContent { get; set; }
        public String DialogContentTimeStamp { get; set; }
        public UpdateErrorDetailsDialogResult DialogResult { get; set; }
        public Action CloseDialogBox { get; set; }
        public ICommand CloseCommand { get; private set; }
        public ICommand RetrieveCommand { get; private set; }
        public List<Product> ErrorUpdateProducts
        {
            get
            {
                return this.errorUpdateProducts;
            }
            set
            {
                this.errorUpdateProducts = value;
                // Only this property raises a change notification; the auto-properties above do
                // not.
                OnPropertyChanged("ErrorUpdateProducts");
            }
        }

        private void InitializeBaseCommand()
        {
            CloseCommand = new BaseCommand(new Action<object>(OnCloseClicked));
            RetrieveCommand = new BaseCommand(new Action<object>(OnRetrieveClicked));
        }

        private void OnRetrieveClicked(object argument)
        {
            // The result is set before closing, so code reading DialogResult once the dialog
            // closes sees Retrieve.
            this.DialogResult = UpdateErrorDetailsDialogResult.Retrieve;
            this.CloseUpdateErrorDetailsDialog();
        }

        private void OnCloseClicked(object argument)
        {
            this.DialogResult = UpdateErrorDetailsDialogResult.Close;
            this.CloseUpdateErrorDetailsDialog();
        }

        private void CloseUpdateErrorDetailsDialog()
        {
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
    }
}
