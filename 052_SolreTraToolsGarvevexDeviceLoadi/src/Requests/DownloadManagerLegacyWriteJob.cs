using System;
using System.Collections.Generic;
using System.IO;
using SolreTra.Tools.Garvevex.DeviceMessaging;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// Defines a legacy *fixed file* that isn't part of any `'.t7$' file
    /// </summary>
    public class DownloadManagerLegacyWriteJob : DownloadManagerWriteJob
    {
        /// <summary>
        /// Creates a new instance of a legacy download manager write job
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>), 
        ///   the legacy files are not trunk type/hardware family specific</param>
        /// <param name="fileOid">The file OID to load</param>
        /// <param name="streamFunction">The function to call that will create a stream of data to send to the device.
        /// No more than one of these streams will be open at once, however may be called multiple times.</param>
        /// <param name="devices">List of <see cref="RemoteFieldDevice"/> that are to receive the request.</param>
        public DownloadManagerLegacyWriteJob(string modelName, FileOid fileOid, Func<Stream> streamFunction, params RemoteFieldDevice[] devices)
            : this(modelName, fileOid, streamFunction, null, devices)
        {
        }

        /// <summary>
        /// Creates a new instance of a legacy download manager write job
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>), 
        ///   the legacy files are not trunk type/hardware family specific</param>
        /// <param name="fileOid">The file OID to load</param>
        /// <param name="streamFunction">The function to call that will create a stream of data to send to the device.
        /// No more than one of these streams will be open at once, however may be called multiple times.</param>
        /// <param name="dataLength">The total length of data</param>
        /// <param name="devices">List of <see cref="RemoteFieldDevice"/> that are to receive the request.</param>
        public DownloadManagerLegacyWriteJob(string modelName, FileOid fileOid, Func<Stream> streamFunction, long? dataLength, params RemoteFieldDevice[] devices)
            : this(modelName, fileOid, streamFunction, dataLength, (IEnumerable<RemoteFieldDevice>) devices)
        {
        }

        /// <summary>
        /// Creates a new instance of a legacy download manager write job
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>), 
        ///   the legacy files are not trunk type/hardware family specific</param>
        /// <param name="fileOid">The file OID to load</param>
        /// <param name="streamFunction">The function to call that will create a stream of data to send to the device.
        /// No more than one of these streams will be open at once, however may be called multiple times.</param>
        /// <param name="devices">List of <see cref="RemoteFieldDevice"/> that are to receive the request.</param>
        public DownloadManagerLegacyWriteJob(string modelName, FileOid fileOid, Func<Stream> streamFunction, IEnumerable<RemoteFieldDevice> devices)
            : this(modelName, fileOid, streamFunction, null, devices)
        {
        }

        /// <summary>
        /// Creates a new instance of a legacy download manager write job
        /// </summary>
        /// <param name="modelName">The unqualified model name (such as <c>'`G36RB18T08'</c>), 
        ///   the legacy files are not trunk type/hardware family specific</param>
        /// <param name="fileOid">The file OID to load</param>
        /// <param name="streamFunction">The function to call that will create a stream of data to send to the device.
        /// No more than one of these streams will be open at once, however may be called multiple times.</param>
        /// <param name="dataLength">The total length of data</param>
        /// <param name="devices">List of <see cref="RemoteFieldDevice"/> that are to receive the request.</param>
        public DownloadManagerLegacyWriteJob(string modelName, FileOid fileOid, Func<Stream> streamFunction, long? dataLength, IEnumerable<RemoteFieldDevice> devices)
            : base(modelName, devices)
        {
            // Each legacy fixed file has its own load type; any other file OID is rejected before
            // the file is added, so no partly built job is left behind.
            LoadType = fileOid switch
            {
                FileOid.BootCode => DownloadManagerLoadType.LegacyBootCode,
                FileOid.MainCode => DownloadManagerLoadType.LegacyMainCodeAndDeleteApplication,
                FileOid.Moi => DownloadManagerLoadType.LegacyObjects,
                FileOid.RadioCode => DownloadManagerLoadType.LegacyRadioCode,
                _ => throw new ArgumentException($"{fileOid} is not supported by the Legacy Fixed Files process")
            };

            // Exactly one file goes into a legacy job; the factory may be called more than once,
            // but only one of its streams is open at any time.
            ProtectedAddFile(fileOid, streamFunction, dataLength);
        }
        
        /// <inheritdoc />
        public override DownloadManagerLoadType LoadType { get; }
    }
}
