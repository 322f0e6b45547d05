namespace Evvedor.Ui.Model
{
    /// <summary>
    /// Represents the download status
    /// </summary>
    public enum DownloadStatus
    {
        /// <summary>
        /// The download was successful
        /// </summary>
        Successful,

        /// <summary>
        /// The download is ongoing
        /// </summary>
        Running,

        /// <summary>
        /// The download is pending
        /// </summary>
        Pending,

        /// <summary>
        /// The download is paused
        /// </summary>
        Paused,

        /// <summary>
        /// The download is unsuccessful
        /// </summary>
        Failed,
    }
}
