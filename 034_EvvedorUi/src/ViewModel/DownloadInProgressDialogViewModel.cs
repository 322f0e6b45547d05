/*
 * Yes/no view model shown while downloads run. Each command stores its answer, closes through
 * CloseDialogBox and clears the disabled look. No is the answer if the dialog closes any other
 * way.
 */
using System;
using System.Windows.Input;
using Evvedor.Ui.AdornDecorator;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Asks whether to go on while downloads are in progress.
    /// </summary>
    public class DownloadInProgressDialogViewModel : ViewModelBase
    {
        public DownloadInProgressDialogViewModel()
        {
            this.DialogResult = DownloadInProgressDialogResult.No;
            this.YesCommand = new BaseCommand(sender => this.Close(DownloadInProgressDialogResult.Yes));
            this.NoCommand = new BaseCommand(sender => this.Close(DownloadInProgressDialogResult.No));
        }

        public DownloadInProgressDialogResult DialogResult { get; private set; }

        public Action CloseDialogBox { get; set; }

        public ICommand YesCommand { get; }

        public ICommand NoCommand { get; }

        /// <summary>
        /// CloseDialogBox must be set before either command runs, because it is called without a
        /// null check.
        /// </summary>
        private void Close(DownloadInProgressDialogResult result)
        {
            this.DialogResult = result;
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
    }
}
