/*
 * Streams a set of files to a Download Manager in blocks during a write session. The constructor
 * opens every file's stream in key order, records each length and rejects any file, or any running
 * total, above uint.MaxValue bytes. The overrides supply the extra Start Session parameters and
 * the attribute match list, take the block size from the Start Session reply, and answer each
 * status code by sending one block. The block size must be read from the Start Session reply
 * before any block is sent. CurrentStream is the cursor shared by every block send, and it only
 * moves forward.
 */
using System;
using System.Buffers;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceLoading;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using String = SolreTra.Tools.Garvevex.DataTypes.String;
using Boolean = SolreTra.Tools.Garvevex.DataTypes.Boolean;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers {
    
    internal class DownloadManagerWriteFileSession : DownloadManagerFileSession<ScheduleDownloadManagerWriteJobs, DownloadManagerWriteJobResult>, IDisposable {
        /// <summary>
        /// One entry per file, in the same key order as FileList, indexed by CurrentStream.
        /// </summary>
        private readonly List<StreamData> Streams;
        private readonly List<FileOid> FileList;
        /// <summary>
        /// Index into Streams of the file being sent; it starts at 0 and is advanced only by a
        /// ReadyForNextFile status.
        /// </summary>
        private int CurrentStream;

        public DownloadManagerWriteJob Job { get; }

        /// <summary>
        /// Sum of all file lengths, kept at or below uint.MaxValue so the (uint) cast in the Start
        /// Session parameters cannot truncate.
        /// </summary>
        protected long AllFilesLength { get; }

        /// <summary>
        /// Stays 0 until the Start Session reply sets it, and a value of 0 or less is rejected
        /// there.
        /// </summary>
        protected int BlockTransferSize;


        private const uint StartSessionCommand = 670U;
        private const uint DownloadCommand = 232U;

        internal DownloadManagerWriteFileSession(HandleScheduleDownloadManagerWriteJobs parent, DownloadManagerWriteJob job) : base(parent, job) {
            Job = job;

            Streams = new List<StreamData>(job.Files.Count);
            FileList = new List<FileOid>(job.Files.Count);
            // Ordering by key fixes the send order, and the same order is used for the file list
            // in the background download parameters.
            foreach (var item in job.Files.OrderBy(f => f.Key)) {
                var fileConstructor = item.Value;
                var stream = fileConstructor.StreamLoader();
                if (stream == null)
                    throw new InvalidOperationException($"No stream object was yielded for {job.Devices[0]} {item.Key}");

                long length;
                try {
                    // If they didn't give us a hint for length, try to use the Stream length which is awesome if
                    // they actually gave us a MemoryStream or something
                    if (fileConstructor.DataLength.HasValue) {
                        length = fileConstructor.DataLength.Value;
                    } else {
                        length = stream.Length;
                    }

                    // Example: a 5,000,000,000 byte file exceeds 4,294,967,295 and throws; this
                    // exception and the combined-length one pass through the general catch below,
                    // so the stream is disposed before they propagate.
                    if (length > uint.MaxValue)
                        throw new InvalidOperationException($"Cannot support a file over {uint.MaxValue} bytes for {item.Key}");
                    // Two files of 3,000,000,000 bytes each pass the per-file check, but the total
                    // reaches 6,000,000,000 on the second file and throws.
                    AllFilesLength += length;
                    if (AllFilesLength > uint.MaxValue)
                        throw new InvalidOperationException($"Cannot support a load over {uint.MaxValue} bytes for all files combined");
                } catch (NotSupportedException err) {
                    // This means the stream couldn't give us its length
                    stream.Dispose();
                    throw new InvalidOperationException($"Stream for {job.Devices[0]} {item.Key} could not yield its length", err);
                } catch (Exception) {
                    // Just as a general rule, if the stream has a problem coming up, we don't want to leak it
                    stream.Dispose();
                    // Rethrowing with a bare throw keeps the original exception and its stack
                    // after the stream is disposed.
                    throw;
                }

                // The cast is exact because length was checked against uint.MaxValue above.
                Streams.Add(new StreamData(item.Key.ToBACoid(), stream, (uint)length));
                FileList.Add(item.Key);
            }
        }

        /// <summary>
        /// Every stream is disposed, including those already closed at end of file.
        /// </summary>
        public override void Dispose() {
            foreach (var data in Streams) {
                data.Stream.Dispose();
            }

            base.Dispose();
        }

        /// <summary>
        /// Per-file transfer state: AmountRead counts the bytes consumed so far, and Closed is set
        /// once AmountRead reaches DataLength.
        /// </summary>
        private class StreamData {
            public BACoid FileObject;
            public Stream Stream;
            public bool Closed;
            public uint DataLength;
            public long AmountRead;

            public StreamData(BACoid bacoid, Stream stream, uint length) {
                FileObject = bacoid;
                Stream = stream;
                DataLength = length;
            }
        }

        /// <summary>
        /// Always sends the total length and a CRC flag of 0; a background download adds the target
        /// list, the per-file object and length list, and a sync flag of false.
        /// </summary>
        protected override IEnumerable<IDataTypeValue> GenerateAdditionalStartSessionParameters() {
            var results = new List<IDataTypeValue>(5) {
                new UnsignedLong((uint)AllFilesLength),
                new UnsignedShort(0) // We don't do invert CRC
            };


            if (Job.LoadType == DownloadManagerLoadType.BackgroundDownload) {
                // Only BACnetDevice entries become multicast targets; other entries in
                // AdjustedDeviceList are dropped.
                var multicastTargets = AdjustedDeviceList.OfType<BACnetDevice>();
                var fileList = Streams.Select(f =>
                        new Struct(f.FileObject, new UnsignedLong(f.DataLength))
                );

                results.Add(new List(multicastTargets.Select(d => new BACoid(BACnetBaseOid.SystemObject, (int)d.InstanceNumber))));
                results.Add(new List(fileList));
                results.Add(new Boolean(false)); // We don't do Sync at this time
            }

            return results;
        }

        /// <summary>
        /// Any status other than these two is ignored here.
        /// </summary>
        protected override async Task ProcessTrunkWork(DownloadManagerStatus statusCode, CancellationToken cancellationToken) {
            switch (statusCode) {
                case DownloadManagerStatus.ReadyForNextBlock:
                    await DownloadBlock(false, cancellationToken);
                    break;
                case DownloadManagerStatus.ReadyForNextFile:
                    await DownloadBlock(true, cancellationToken);
                    break;
            }
        }

        /// <summary>
        /// Download the next block of data
        /// </summary>
        /// <param name="openNewFile">If true indicates to seek forward to the next file before downloading</param>
        private async Task DownloadBlock(bool openNewFile, CancellationToken cancellationToken) {
            // The current file must be finished before advancing. Example: with two files and
            // CurrentStream at 1, a ReadyForNextFile status increments it to 2, which is not below
            // Count, so it throws.
            if (openNewFile) {
                if (!Streams[CurrentStream].Closed)
                    throw new UnexpectedDataException(null, $"Did not complete file {CurrentStream}, but DownloadManager said it was ready for the next file");
                if (++CurrentStream >= Streams.Count)
                    throw new UnexpectedDataException(null, $"Download Manager requested another file when we have no more to give ({CurrentStream})");
            }

            var streamData = Streams[CurrentStream];
            // A ReadyForNextBlock status on a file that is already closed sends nothing.
            if (streamData.Closed) {
                Parent.Log.LogInformation($"{DownloadManagerStatus.ReadyForNextBlock} was reported, but there is no more data to give for the current file (double buffer condition)");
                return;
            }

            var (bytesInBuffer, base64Data) = await ReadPreciselyBlockTransferSize(streamData, cancellationToken);

            // The stream is closed before the command goes out, so a later ReadyForNextBlock
            // status for this file takes the early return above.
            var endOfFile = streamData.AmountRead >= streamData.DataLength;
            if (endOfFile) {
                streamData.Stream.Close();
                streamData.Closed = true;
            }

            // The count is the raw byte count, not the base64 length. Example: 3 bytes encode to 4
            // characters, and 3 is sent.
            var commandArguments = new List(new IDataTypeValue[] {
                    new UnsignedLong(SessionID), 
                    new String(base64Data), 
                    new UnsignedLong((uint)bytesInBuffer), 
                });

            var request = SendCommand.InternalCommand(TrueDownloadManager, DownloadCommand, new IDataTypeValue[] { commandArguments });
            request.RequestLogLevel = TransferRequestLogLevel;
            request.ResponseLogLevel = TransferResponseLogLevel;

            var reply = await Parent.Bus.Submit(request, cancellationToken);

            // This is logged only after Submit returns, because a failed submit throws before
            // reaching it.
            if (endOfFile)
                Parent.Log.LogInformation("Session {sessionID} Completed file {fileNumber}", SessionID, CurrentStream);

            DownloadManagerStatus status;
            DownloadManagerError error;

            // The reply's first element must be a list holding the status and then the error; any
            // conversion failure is wrapped as unexpected data.
            try {
                var lst = reply[0].ChangeType<List>();
                status = lst[0].ChangeType<DownloadManagerStatus>();
                error = lst[1].ChangeType<DownloadManagerError>();
            }
            catch (Exception err) {
                throw new UnexpectedDataException(reply, err);
            }

            // Any status other than Ok aborts the transfer.
            if (status != DownloadManagerStatus.Ok)
                throw new Exception($"Data transfer error: {status} / {error}");
        }

        /// <summary>
        /// Fills one block, or less for the file's last block, by reading repeatedly, since
        /// ReadAsync may return fewer bytes than asked. Example: with a BlockTransferSize of 1000
        /// and a DataLength of 2500, successive calls yield 1000, 1000 and 500 bytes.
        /// </summary>
        private async Task<(int bytesInBuffer, string base64Data)> ReadPreciselyBlockTransferSize(StreamData streamData, CancellationToken cancellationToken) {
            var bytesInBuffer = 0;
            // Rent may return a larger array, so only the first BlockTransferSize bytes are used;
            // the finally block returns it even on exceptions or cancellation.
            byte[] buffer = ArrayPool<byte>.Shared.Rent(BlockTransferSize);
            try {
                while (bytesInBuffer < BlockTransferSize && streamData.AmountRead < streamData.DataLength) {
                    int bytesReadOne = await streamData.Stream.ReadAsync(buffer, bytesInBuffer, BlockTransferSize - bytesInBuffer, cancellationToken);
                    streamData.AmountRead += bytesReadOne;
                    bytesInBuffer += bytesReadOne;

                    // If they gave us a 0 read, just quit out
                    if (bytesReadOne == 0) {
                        // A zero-byte read before DataLength is reached means the stream held
                        // fewer bytes than declared.
                        if (streamData.AmountRead >= streamData.DataLength) {
                            // This is fine, we hit the end of the data
                            break;
                        }

                        // If they gave us a 0 read and we still need more data, something wrong happened
                        throw new InvalidOperationException("The stream did not yield enough bytes of data (did you forget to seek to the correct position?)");
                    }
                }

                // Only the filled part of the rented buffer is encoded, never the leftover pool
                // contents.
                var base64Data = System.Convert.ToBase64String(buffer, 0, bytesInBuffer);
                return (bytesInBuffer, base64Data);
            }
            finally {
                ArrayPool<byte>.Shared.Return(buffer);
            }
        }

        /// <summary>
        /// The model name entry is always present; the DMCS and ACS version entries are added only
        /// when set, and each must fit in a byte.
        /// </summary>
        protected override ListOf GenerateAttributeMatchList() {
            var attributeList = new List<List>(3) {
                
                new List(new IDataTypeValue[] { new EnumMember(70U), new String(Job.ModelName) })
            };
            
            if (Job.DmcsVersion.HasValue) {
                // Example: 255 is accepted and 256 throws.
                if (Job.DmcsVersion.Value > 255)
                    throw new ArgumentOutOfRangeException(nameof(Job.DmcsVersion));
                attributeList.Add(new List(new IDataTypeValue[] { new EnumMember(4129), new UnsignedByte((byte)Job.DmcsVersion.Value) }));
            }

            if (Job.AcsVersion.HasValue) {
                if (Job.AcsVersion.Value > 255)
                    throw new ArgumentOutOfRangeException(nameof(Job.AcsVersion));
                attributeList.Add(new List(new IDataTypeValue[] { new EnumMember(4128), new UnsignedByte((byte)Job.AcsVersion.Value) }));
            }

            return new ListOf(DataType.List, attributeList);
        }


        /// <summary>
        /// The block size is taken from reply element 3 when present. With three or fewer elements
        /// it stays 0 and the check below throws.
        /// </summary>
        protected override Task ProcessAdditionalStartSessionReplyInfo(IList<IDataTypeValue> startSessionReply) {
            try {
                if (startSessionReply.Count > 3)
                    BlockTransferSize = startSessionReply[3].ChangeType<int>();
            } catch (Exception err) {
                throw new UnexpectedDataException(startSessionReply, err);
            }

            if (BlockTransferSize <= 0)
                throw new UnexpectedDataException(startSessionReply, "The Download Manager did not yield an actionable Start Session result");

            return Task.CompletedTask;
        }

    }
}
