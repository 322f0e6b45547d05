namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Answer from the dialog that asks whether to cancel a download.
    /// </summary>
    public enum DownloadCancelDialogResult
    {
        /// <summary>
        /// Represents Ok/Yes result
        /// </summary>
        Yes,

        /// <summary>
        /// Represents No result
        /// </summary>
        No
    }
}
