/*
 * Yes/no view model for cancelling a product download. Both commands record the answer, close the
 * dialog through the supplied action and remove the disabled look. The answer starts as No, so
 * closing the dialog any other way counts as No.
 */
using System;
using System.Windows.Input;
using Evvedor.Ui.AdornDecorator;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Asks whether the download of a product is to be cancelled.
    /// </summary>
    public class DownloadCancelDialogViewModel : ViewModelBase
    {
        public DownloadCancelDialogViewModel(string baseProductDisplayName)
        {
            this.ProductDisplayName = baseProductDisplayName;
            this.DialogResult = DownloadCancelDialogResult.No;
            this.YesCommand = new BaseCommand(sender => this.Close(DownloadCancelDialogResult.Yes));
            this.NoCommand = new BaseCommand(sender => this.Close(DownloadCancelDialogResult.No));
        }

        public string ProductDisplayName { get; }

        public DownloadCancelDialogResult DialogResult { get; private set; }

        public Action CloseDialogBox { get; set; }

        public ICommand YesCommand { get; }

        public ICommand NoCommand { get; }

        /// <summary>
        /// The result is set before closing, so a caller reading DialogResult after ShowDialog
        /// returns sees the answer.
        /// </summary>
        private void Close(DownloadCancelDialogResult result)
        {
            this.DialogResult = result;
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
    }
}
