using SolreTra.Tools.Garvevex.DeviceMessaging;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Threading;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// This class represents a job that can be scheduled in the download manager. Supports Array, Point and UDT devices.
    /// </summary>
    public abstract class DownloadManagerWriteJob : DownloadManagerJob
    {
        /// <summary>
        /// Built once on the first GetFileOids call after freezing; later file changes are blocked
        /// by the freeze, so the cached order stays valid.
        /// </summary>
        private IReadOnlyCollection<FileOid> _LazyOrderedOids;

        /// <summary>
        /// ACS version - Not part of older GBA API
        /// </summary>
        public uint? AcsVersion { get; set; }

        /// <summary>
        /// DMCS version - Not part of older GBA API
        /// </summary>
        public uint? DmcsVersion { get; set; }

        /// <summary>
        /// Create a job for the download manager. This constructor doesn't include any files to load. Those will have
        /// to be added later before scheduling. This is normally used for point, UDT or array device loads. You need to
        /// build an LonPointLoad using the Load.Build() function, and then add those directly to the job.
        /// </summary>
        protected DownloadManagerWriteJob(string modelName, IEnumerable<RemoteFieldDevice> devices)
            : this(modelName, devices, Enumerable.Empty<(FileOid, Func<Stream>)>())
        { }

        private readonly Dictionary<FileOid, FileConstructor> _FileDict = new Dictionary<FileOid, FileConstructor>();

        /// <summary>
        /// Create a job for the download manager to write data to a single device that contains multiple files
        /// </summary>
        protected DownloadManagerWriteJob(string modelName, IEnumerable<RemoteFieldDevice> devices, IEnumerable<(FileOid, Func<Stream>)> filesToWrite)
            : base(modelName, devices)
        {
            // A null sequence is rejected, while an empty one is allowed so that files can be
            // added before scheduling.
            if (filesToWrite == null)
            {
                throw new ArgumentNullException(nameof(filesToWrite));
            }

            foreach (var f in filesToWrite)
            {
                ProtectedAddFile(f.Item1, f.Item2);
            }
        }

        /// <summary>
        /// Holds a delegate rather than an open stream, so the data is produced only when the
        /// transfer needs it; DataLength is null when the caller gave no length.
        /// </summary>
        public struct FileConstructor
        {
            public Func<Stream> StreamLoader;
            public long? DataLength;
        }
        /// <summary>
        /// Contains the list of filesToWrite, their stream contruction delegates, and their data lengths if specified.
        /// </summary>
        public IReadOnlyDictionary<FileOid, FileConstructor> Files => _FileDict;

        protected void ProtectedAddFile(FileOid fileOid, Func<Stream> streamFunction, long? dataLength = null)
        {
            ThrowIfFrozen();

            if (streamFunction == null)
            {
                throw new ArgumentNullException(nameof(streamFunction));
            }

            // Each file id may appear only once per job; a second add throws instead of replacing
            // the first.
            if (!_FileDict.ContainsKey(fileOid))
            {
                _FileDict.Add(fileOid, new FileConstructor { StreamLoader = streamFunction, DataLength = dataLength });
            }
            else
            {
                throw new ArgumentException($"Can't add more than one file per file BACoid. {fileOid} already taken.");
            }
        }

        /// <inheritdoc />
        internal override void ValidateAndFreeze()
        {
            // A job with no files fails here, when it is added to a schedule, instead of at
            // construction.
            if (_FileDict.Count <= 0)
                throw new InvalidOperationException("At least one file must be specified");

            base.ValidateAndFreeze();
        }

        [SuppressMessage("Code Analysis", "CA1065:Do not raise exceptions in unexpected locations", Justification = "This is a concrete instance that exists to simplify user interface. We don't want to handle null cases everywhere.")]
        internal override IReadOnlyCollection<FileOid> GetFileOids()
        {
            // The order is computed only after freezing, so it cannot be cached before the file
            // set is final.
            ThrowIfNotFrozen();

            // Files are returned sorted by file id, not in insertion order; LazyInitializer builds
            // the list once and then reuses it.
            return LazyInitializer.EnsureInitialized(ref _LazyOrderedOids, () => _FileDict.OrderBy(f => f.Key).Select(f => f.Key).ToList().AsReadOnly());
        }
    }
}
