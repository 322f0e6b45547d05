namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// The possible result for a download in progress
    /// </summary>
    public enum DownloadInProgressDialogResult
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
