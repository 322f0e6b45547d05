using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers
{
    internal class DownloadManagerReadFileSession : DownloadManagerFileSession<ScheduleDownloadManagerReadJobs, DownloadManagerReadJobResult>, IDisposable
    {
        /// <summary>
        /// Streams and FileList share indexes, both built in the same sorted file order;
        /// CurrentStream is the index of the file now receiving blocks.
        /// </summary>
        private readonly List<StreamData> Streams;
        private readonly List<FileOid> FileList;
        private int CurrentStream;

        private const uint StartSessionCommand = 670; //Device.getObject(51).operatingProperty() gets us in dev (S20)
        private const uint UploadCommand = 233; //Device.getObject(51).upload([0]); // {1, [10], "MAIN_PRG", 26173, "IDLE", ""}

        internal DownloadManagerReadFileSession(HandleScheduleDownloadManagerReadJobs parent, DownloadManagerReadJob job) : base(parent, job)
        {
            Job = job;

            //I'm going to need a place to put a StreamWriter off to the side
            Streams = new List<StreamData>(job.Files.Count);

            //Used to keep track of the FileOid we're on (FileOids are transferred in sequence)
            FileList = new List<FileOid>(job.Files.Count);

            // Files are sorted because they arrive in sequence; this order must match the file
            // number list sent in the start parameters.
            foreach (FileOid fileOid in job.Files.OrderBy(f => f))
            {
                //Stream to write into...
                Stream stream = new MemoryStream();
                Streams.Add(new StreamData(fileOid.ToBACoid(), stream));

                //Stow the Oids so we know which is which.
                FileList.Add(fileOid);
            }
        }

        public DownloadManagerReadJob Job { get; }

        public override void Dispose()
        {
            base.Dispose();
        }

        protected override async Task ProcessTrunkWork(DownloadManagerStatus statusCode, CancellationToken cancellationToken)
        {
            if (statusCode == DownloadManagerStatus.ReadyForNextBlock)
            {
                await UploadBlock(cancellationToken);
            }
        }

        /// <summary>
        /// Invoked when we reach a state where we're ready for the next block of data from the target device.
        /// </summary>
        /// <param name="cancellationToken"></param>
        /// <returns></returns>
        private async Task UploadBlock(CancellationToken cancellationToken)
        {
            // Each upload names the session ID; the reply has transfer state, last-block flag,
            // base-64 data and reported size, in that order.
            IDataTypeValue sessionID = new List(new[] { new UnsignedLong(SessionID) });

            var sendCommand = SendCommand.InternalCommand(TrueDownloadManager, UploadCommand, sessionID);
            sendCommand.RequestLogLevel = TransferRequestLogLevel;
            sendCommand.ResponseLogLevel = TransferResponseLogLevel;

            var dataValues = await Parent.Bus.Submit(sendCommand, cancellationToken);
            var isLastBlock = dataValues[1].ChangeType<DataTypes.Boolean>();

            //String encoded in Base 64
            var dataString = dataValues[2].ChangeType<DataTypes.String>().ToString();
            var dataSize = dataValues[3].ChangeType<UnsignedLong>().Value;

            //Write bytes to it. We're going to want this to be fairly quick, because devices can have 5-10 or more
            //extremely tiny files that we're concatenating together.

            byte[] dataBytes = System.Convert.FromBase64String(dataString);

            // A length mismatch is only logged; the decoded bytes are written either way.
            if (dataBytes.Length != (long)dataSize)
            {
                Parent.Log.LogWarning("Reported length is different than decoded length: {reported} vs. {decoded}.", dataSize, dataBytes.Length);
            }

            // Blocks are appended to the current file's stream until the device marks the last
            // block.
            Streams[CurrentStream].Stream.Write(dataBytes, 0, dataBytes.Length);

            //Is it the last block of the file?
            if ((bool)isLastBlock)
            {
                //Turn the output from our stream into the Template instance, then call the event.
                int taskStreamMarker = CurrentStream;

                // The callback runs on a background task stored in the parent's final tasks, so it
                // can overlap later blocks; each task uses only its own stream.
                Parent.FinalTasks.Add(Task.Run(() =>
                {
                    Streams[taskStreamMarker].Stream.Position = 0; //Rewind

                    //Fire the event, by way of our parent Event Handler with this information
                    if (Parent.Request.FileCompleteCallback != null)
                    {
                        Parent.Request.FileCompleteCallback(Job.Devices[0], FileList[taskStreamMarker], Streams[taskStreamMarker].Stream);
                    }

                    // The stream is closed after the callback returns, so the callback must finish
                    // reading it before then.
                    Streams[taskStreamMarker].Stream.Close(); //Destroy it (back in our memory space at least)
                }));

                //Move our counter to the next one
                CurrentStream += 1;
            }

            DownloadManagerStatus status;
            DownloadManagerError error;

            // The transfer state is checked only after the block is written and any finished file
            // is queued.
            try
            {
                var transferStateList = dataValues[0].ChangeType<List>();
                status = transferStateList[0].ChangeType<DownloadManagerStatus>();
                error = transferStateList[1].ChangeType<DownloadManagerError>();
            }
            catch (Exception ex)
            {
                throw new UnexpectedDataException(dataValues, ex);
            }

            if (status != DownloadManagerStatus.Ok)
            {
                throw new Exception($"Data transfer error: {status} / {error}");
            }
        }

        /// <summary>
        /// Generates the filter criteria for our attempt to gather files.
        /// </summary>
        /// <returns></returns>
        protected override ListOf GenerateAttributeMatchList()
        {
            var criteria = new List<List>(1)
            {
                new List(new IDataTypeValue[]
                {
                    new EnumMember(70), //Search for Files
                    new DataTypes.String(Job.ModelName)
                })
            };

            return new ListOf(DataType.List, criteria);
        }

        /// <summary>
        /// Overridden to include the FileOid that will be transferred.
        /// </summary>
        /// <returns></returns>
        protected override IEnumerable<IDataTypeValue> GenerateAdditionalStartSessionParameters()
        {
            var returnList = new List<IDataTypeValue>(3);

            //File numbers we are going to include
            var fileList = new List(FileList.Select(id => (IDataTypeValue)new UnsignedShort((ushort)(int)id)));
            returnList.Add(fileList);

            //Not sure what this is
            returnList.Add(new UnsignedShort(0x0000));

            //Point to Device List... 
            BACnetDevice objectIdentifier = Job.Devices.First() as BACnetDevice;
            // The device list value is added only for BACnet devices; other types send just the
            // file list and the zero value.
            if (objectIdentifier != null)
            {
                returnList.Add(new List(new IDataTypeValue[]
                {
                    new BACoid(ClassId.Device, (int)objectIdentifier.InstanceNumber)
                }));
            }

            return returnList;
        }

        /// <summary>
        /// Used to map a FileOID to a meaningful output.
        /// </summary>
        private class StreamData
        {
            public BACoid FileObject;
            public Stream Stream;

            public StreamData(BACoid bacoid, Stream stream)
            {
                FileObject = bacoid;
                Stream = stream;
            }
        }
    }
}
