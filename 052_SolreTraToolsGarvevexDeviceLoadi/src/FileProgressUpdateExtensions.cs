namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    /// <summary>
    /// Defines extension methods for <see cref="FileProgressUpdate.FileProgressStatus"/>
    /// </summary>
    public static class FileProgressUpdateExtensions
    {
        /// <summary>
        /// Returns <c>true</c> whenever the download job status is a valid terminal state (which would be
        /// all cases except for <see cref="FileProgressUpdate.FileProgressStatus.InProgress"/>,
        /// <see cref="FileProgressUpdate.FileProgressStatus.Pending"/> or
        /// <see cref="FileProgressUpdate.FileProgressStatus.Empty"/>)
        /// </summary>
        public static bool IsFinished(this FileProgressUpdate.FileProgressStatus status)
        {
            // Any status not listed, including values added to the enum later, counts as finished,
            // so a new non-terminal status must be added to this list or polling will stop early.
            switch (status)
            {
                case FileProgressUpdate.FileProgressStatus.Empty:
                case FileProgressUpdate.FileProgressStatus.InProgress:
                case FileProgressUpdate.FileProgressStatus.Pending:
                    return false;
                default:
                    return true;
            }
        }

        /// <summary>
        /// Pending is missing here although IsFinished treats it as unfinished: a pending job is
        /// still waited on, but no more data is sent for it.
        /// </summary>
        internal static bool NeedsToSendMoreData(this FileProgressUpdate.FileProgressStatus status)
        {
            switch (status)
            {
                case FileProgressUpdate.FileProgressStatus.Empty:
                case FileProgressUpdate.FileProgressStatus.InProgress:
                    return true;
                default:
                    return false;
            }
        }
    }
}
