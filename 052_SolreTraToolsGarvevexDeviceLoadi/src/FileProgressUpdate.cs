using SolreTra.Tools.Garvevex.DeviceMessaging;
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    /// <summary>
    /// Represents the progress and error information for a device.
    /// </summary>
    public class FileProgressUpdate : IEquatable<FileProgressUpdate>
    {
        /// <summary>
        /// The status of the zip file.
        /// </summary>
        public FileProgressStatus Status { get; }

        /// <summary>
        /// The remote field device where the files are loaded.
        /// </summary>
        public RemoteFieldDevice Device { get; }

        /// <summary>
        /// The collection of files being processed.
        /// </summary>
        public IReadOnlyCollection<FileOid> Files { get; }

        /// <summary>
        /// Represents the progress of the current request.
        /// </summary>
        public int ProgressPercentage { get; }

        /// <summary>
        /// Represents the error raised by the waveserver.
        /// </summary>
        public DownloadManagerError? DownloadManagerError { get; }

        /// <summary>
        /// Gets a boolean value indicating whether the device has completed all of its work or not.
        /// </summary>
        public bool DeviceCompleted { get; }

        /// <summary>
        /// Describes whether the operation is over and it completed successfully.
        /// </summary>
        public bool DeviceCompletedSuccessfully =>
            DeviceCompleted && Status == FileProgressStatus.Complete;

        /// <summary>
        /// Acts as the status that the field device can be in.
        /// </summary>
        public enum FileProgressStatus
        {
            /// <summary>
            /// The write job is in an unknown state.
            /// </summary>
            None,
            /// <summary>
            /// The field device was not eligible to receive requests from the session and was skipped.
            /// </summary>
            Skipped,
            /// <summary>
            /// The field device is currently transferring a file to or from the waveserver.
            /// </summary>
            InProgress,
            /// <summary>
            /// The field device is currently verifying the file.
            /// </summary>
            Verification,
            /// <summary>
            /// The field device has completed a file transfer.
            /// </summary>
            Complete,
            /// <summary>
            /// The field device has received an error.
            /// </summary>
            Error,
            Pending,
            Empty = None,
            Sending = InProgress,
            Transferring = InProgress,
            Verifying = Verification,
            Success = Complete,
            NoFileAvailable = Skipped,
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FileProgressUpdate"></see> class.
        /// </summary>
        /// <param name="status"></param>
        /// <param name="device"></param>
        /// <param name="files"></param>
        /// <param name="progressPercentage"></param>
        /// <param name="error"></param>
        public FileProgressUpdate(FileProgressStatus status, RemoteFieldDevice device, IReadOnlyCollection<FileOid> files, int progressPercentage, DownloadManagerError? error)
        {
            Status = status;
            // Device and Files are required. Status, percentage and error are stored as given,
            // with no range check on the percentage.
            Device = device ?? throw new ArgumentNullException(nameof(device));
            Files = files ?? throw new ArgumentNullException(nameof(files));
            ProgressPercentage = progressPercentage;
            DownloadManagerError = error;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FileProgressUpdate"></see> class.
        /// </summary>
        /// <param name="status"></param>
        /// <param name="device"></param>
        /// <param name="files"></param>
        /// <param name="progressPercentage"></param>
        /// <param name="error"></param>
        /// <param name="deviceCompleted"></param>
        public FileProgressUpdate(FileProgressStatus status, RemoteFieldDevice device, IReadOnlyCollection<FileOid> files, int progressPercentage, DownloadManagerError? error, bool deviceCompleted)
            : this(status, device, files, progressPercentage, error)
        {
            // Constructors without this flag leave DeviceCompleted false, which also makes
            // DeviceCompletedSuccessfully false.
            DeviceCompleted = deviceCompleted;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FileProgressUpdate"></see> class.
        /// </summary>
        /// <param name="update"></param>
        /// <param name="deviceCompleted"></param>
        public FileProgressUpdate(FileProgressUpdate update, bool deviceCompleted)
            : this(update.Status, update.Device, update.Files, update.ProgressPercentage, update.DownloadManagerError)
        {
            // Copies every other member from update. A null update throws NullReferenceException
            // before this body runs, not ArgumentNullException.
            DeviceCompleted = deviceCompleted;
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            return Equals(obj as FileProgressUpdate);
        }

        /// <inheritdoc />
        public bool Equals(FileProgressUpdate other)
        {
            // Files are compared in order. Two missing errors count as equal, because == on
            // nullable values matches when both have no value.
            return other != null &&
                   Status == other.Status &&
                   EqualityComparer<RemoteFieldDevice>.Default.Equals(Device, other.Device) &&
                   Files.SequenceEqual(other.Files) &&
                   ProgressPercentage == other.ProgressPercentage &&
                   DownloadManagerError == other.DownloadManagerError &&
                   DeviceCompleted == other.DeviceCompleted;
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            int hashCode = 2133465902;
            hashCode = hashCode * -1521134295 + Status.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<RemoteFieldDevice>.Default.GetHashCode(Device);
            hashCode = hashCode * -1521134295 + Files.GetEnumerableHashCode(EqualityComparer<FileOid>.Default);
            hashCode = hashCode * -1521134295 + ProgressPercentage.GetHashCode();
            // A missing error hashes to 0.
            hashCode = hashCode * -1521134295 + DownloadManagerError.GetHashCode();
            hashCode = hashCode * -1521134295 + DeviceCompleted.GetHashCode();
            return hashCode;
        }

        /// <inheritdoc />
        public override string ToString()
        {
            // The completed tag follows the device text with no separator, files are joined
            // without spaces, and a missing error prints nothing, for example
            // FileProgress:(D(Completed),Complete,[f1,f2],100%,).
            return string.Format("FileProgress:({0}{1},{2},[{3}],{4}%,{5})", Device, DeviceCompleted ? "(Completed)" : "", Status, string.Join(",", Files), ProgressPercentage, DownloadManagerError);
        }
    }
}
