using SolreTra.Tools.Garvevex.DeviceMessaging;
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// This class represents a job submitted to the download manager. This job can contain multiple files, but will
    /// all be read from a single device.
    /// </summary>
    public class DownloadManagerReadJob : DownloadManagerJob
    {
        /// <summary>
        /// Create a new download manager job.
        /// </summary>
        public DownloadManagerReadJob(string modelName, RemoteFieldDevice device)
            : base(modelName, new[] { device })
        {
            // The base constructor has already run with a one-element array by the time this check
            // executes, so a null device is rejected here rather than before the base sees it.
            if (device == null)
            {
                throw new ArgumentNullException(nameof(device));
            }
        }

        /// <summary>
        /// Default constructor that accepts an Enumerable of file oids.
        /// </summary>
        public DownloadManagerReadJob(string modelName, RemoteFieldDevice device, IEnumerable<FileOid> filesToRead) : base(modelName, new[] { device })
        {
            if (device == null)
            {
                throw new ArgumentNullException(nameof(device));
            }

            if (filesToRead == null)
            {
                throw new ArgumentNullException(nameof(filesToRead));
            }

            // Each file goes through ProtectedAddFile so duplicates are rejected at construction
            // exactly as they would be when added later.
            foreach (var f in filesToRead)
            {
                ProtectedAddFile(f);
            }
        }

        /// <summary>
        /// Default constructor that accepts a params array of file oids.
        /// </summary>
        public DownloadManagerReadJob(string modelName, RemoteFieldDevice device, params FileOid[] filesToRead) : this(modelName, device, (IEnumerable<FileOid>)filesToRead) { }

        /// <summary>
        /// Contains the list of filesToRead that should be read in this job.
        /// </summary>
        public IReadOnlyCollection<FileOid> Files => _Files;

        /// <summary>
        /// Rejects changes once the job is frozen by scheduling, and rejects a file id already
        /// present in the list.
        /// </summary>
        protected void ProtectedAddFile(FileOid fileOid)
        {
            ThrowIfFrozen();

            if (_Files.Contains(fileOid))
            {
                throw new ArgumentException($"Can't add more than one file per file BACoid. {fileOid} already taken.");
            }
            else
            {
                _Files.Add(fileOid);
            }
        }

        private readonly List<FileOid> _Files = new List<FileOid>();

        /// <inheritdoc />
        internal override void ValidateAndFreeze()
        {
            // An empty read job is refused when it is added to a schedule, not when it is built,
            // so files may be added after construction.
            if (_Files.Count <= 0)
                throw new InvalidOperationException("At least one file must be specified");

            base.ValidateAndFreeze();
        }

        /// <inheritdoc />
        public override DownloadManagerLoadType LoadType => DownloadManagerLoadType.Upload;

        /// <summary>
        /// Returns the files in the order they were added, unlike write jobs, which sort by file
        /// id.
        /// </summary>
        internal override IReadOnlyCollection<FileOid> GetFileOids()
        {
            return _Files.AsReadOnly();
        }
    }
}
