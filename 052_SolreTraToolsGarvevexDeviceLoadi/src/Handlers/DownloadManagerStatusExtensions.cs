/*
 * Maps a status reported by the Download Manager, together with the reported progress percentage,
 * onto the file progress status used in per-device progress updates.
 */
namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers
{
    /// <summary>
    /// Helper methods for <see cref="DownloadManagerStatus"/>.
    /// </summary>
    internal static class DownloadManagerStatusExtensions
    {
        /// <summary>
        /// Converts a <see cref="DownloadManagerStatus"/> into the <see cref="FileProgressUpdate.FileProgressStatus"/>.
        /// </summary>
        /// <param name="status"></param>
        /// <param name="progressPercentage"></param>
        /// <returns></returns>
        internal static FileProgressUpdate.FileProgressStatus ToFileProgressStatus(this DownloadManagerStatus status, int progressPercentage)
        {
            switch (status)
            {
                // Each of these three failure statuses, whether the failure was toward the device
                // or toward the computer, becomes Error.
                case DownloadManagerStatus.Error:
                case DownloadManagerStatus.TransferToDeviceFailed:
                case DownloadManagerStatus.TransferToComputerFailed:
                    return FileProgressUpdate.FileProgressStatus.Error;

                case DownloadManagerStatus.TransferToDeviceSuccessful:
                case DownloadManagerStatus.TransferToComputerSuccessful:
                    return FileProgressUpdate.FileProgressStatus.Complete;

                // A finished transfer is reported as Verification, not Complete; only the two
                // successful statuses above give Complete.
                case DownloadManagerStatus.TransferComplete:
                    return FileProgressUpdate.FileProgressStatus.Verification;

                case DownloadManagerStatus.RetrievingDeviceStatus:
                    // The percentage decides the result here: 98 gives InProgress, while 99 or 100
                    // gives Verification.
                    if (progressPercentage < 99)
                        return FileProgressUpdate.FileProgressStatus.InProgress;
                    else
                        return FileProgressUpdate.FileProgressStatus.Verification;
                // Any status not listed above, including values this switch does not name, is
                // treated as InProgress.
                default:
                    return FileProgressUpdate.FileProgressStatus.InProgress;
            }
        }
    }
}
