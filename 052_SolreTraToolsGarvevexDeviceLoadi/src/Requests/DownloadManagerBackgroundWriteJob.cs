using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolreTra.Tools.Garvevex.DeviceMessaging;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// A subrequest for loading a MS/TP device into the MS/TP background queue
    /// </summary>
    public class DownloadManagerBackgroundWriteJob : DownloadManagerWriteJob
    {
        /// <inheritdoc/>
        public override DownloadManagerLoadType LoadType { get; } = DownloadManagerLoadType.BackgroundDownload;

        /// <summary>
        /// Creates a new instance of the mstp portion of the request, which can only contain MS/TP devices.
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>)</param>
        /// <param name="devices">The set of devices to open devices to</param>
        public DownloadManagerBackgroundWriteJob(string modelName, IEnumerable<RemoteFieldDevice> devices)
            : base(modelName, devices)
        {
        }

        /// <summary>
        /// Creates a new instance of the mstp portion of the request, which can only contain MS/TP devices.
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>)</param>
        /// <param name="devices">The set of devices to open devices to</param>
        public DownloadManagerBackgroundWriteJob(string modelName, params RemoteFieldDevice[] devices)
            : this(modelName, (IEnumerable<RemoteFieldDevice>) devices)
        {
        }

        /// <summary>
        /// Creates a new instance of the mstp portion of the request, which can only contain MS/TP devices.
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>)</param>
        /// <param name="device">The device to load files into</param>
        /// <param name="filesToWrite">The files to write</param>
        public DownloadManagerBackgroundWriteJob(string modelName, RemoteFieldDevice device, params (FileOid, Func<Stream>)[] filesToWrite)
            : this(modelName, new[] { device }, (IEnumerable<(FileOid, Func<Stream>)>) filesToWrite)
        {
        }

        /// <summary>
        /// Creates a new instance of the mstp portion of the request, which can only contain MS/TP devices.
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>)</param>
        /// <param name="devices">The devices to load files into</param>
        /// <param name="filesToWrite">The files to write</param>
        public DownloadManagerBackgroundWriteJob(string modelName, IEnumerable<RemoteFieldDevice> devices, IEnumerable<(FileOid, Func<Stream>)> filesToWrite)
            : base(modelName, devices, filesToWrite)
        {
        }

        /// <summary>
        /// Creates a new instance of the mstp portion of the request, which can only contain MS/TP devices.
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>)</param>
        /// <param name="devices">The set of devices to open devices to</param>
        /// <param name="filesToWrite">The files to request writing on each device</param>
        public DownloadManagerBackgroundWriteJob(string modelName, IEnumerable<RemoteFieldDevice> devices, IEnumerable<KeyValuePair<FileOid, Func<Stream>>> filesToWrite)
            : base(modelName, devices, filesToWrite.Select(x => (x.Key, x.Value)))
        {
        }

        /// <summary> Adds a new file to the background request </summary>
        /// <param name="fileOid">The fileOid for the download operation</param>
        /// <param name="streamFunction">A function that generates a stream to read from to send to the device</param>
        public void AddFile(FileOid fileOid, Func<Stream> streamFunction)
        {
            // A null length means the download wait cannot be worked out in advance for this file.
            ProtectedAddFile(fileOid, streamFunction, null);
        }
        
        /// <summary> Adds a new file to the background request </summary>
        /// <param name="fileOid">The fileOid for the download operation</param>
        /// <param name="streamFunction">A function that generates a stream to read from to send to the device</param>
        /// <param name="dataLength">Used to allow us to pre-calculate the download wait</param>
        public void AddFile(FileOid fileOid, Func<Stream> streamFunction, long? dataLength)
        {
            // The length is passed through as given; no check against the stream's actual size is
            // made here.
            ProtectedAddFile(fileOid, streamFunction, dataLength);
        }
    }
}
