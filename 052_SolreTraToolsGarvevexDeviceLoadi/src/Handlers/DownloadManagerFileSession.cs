using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers
{
    /// <summary>
    /// Contains all behaviors necessary to manage a Download Manager transfer.
    /// </summary>
    /// <typeparam name="T">The type of the inherited <see cref="ScheduleDownloadManagerJobs{U}"/></typeparam>
    /// <typeparam name="U">The type of the inherited <see cref="DownloadManagerJobResult"/></typeparam>
    internal abstract class DownloadManagerFileSession<T, U> : IDisposable, ISession
        where T : ScheduleDownloadManagerJobs<U>
        where U : DownloadManagerJobResult
    {
        private const uint StartSessionCommand = 670;

        /// <summary>
        /// Backing field for <see cref="TransferRequestLogLevel"/>.
        /// </summary>
        private LogLevel _TransferRequestLogLevel;

        /// <summary>
        /// Backing field for <see cref="TransferResponseLogLevel"/>.
        /// </summary>
        private LogLevel _TransferResponseLogLevel = LogLevel.Information;

        /// <summary>
        /// The event handler managing this session.
        /// </summary>
        protected readonly HandleScheduleDownloadManagerJobs<T, U> Parent;

        /// <summary>
        /// A list of RemoteFieldDevices in the actual download job, minus any Exclusions.
        /// </summary>
        protected readonly List<RemoteFieldDevice> AdjustedDeviceList;

        /// <summary>
        /// device reference -> progress tracking
        /// </summary>
        private readonly Dictionary<RemoteFieldDevice, FileProgressUpdate> _LastDeviceUpdates;

        /// <summary>
        /// This is the true, actual Device Reference for the download manager.
        /// </summary>
        private GarvevexObjectReference _TrueDownloadManager;

        /// <summary>
        /// The ID for this session, as set in the Start Session response.
        /// </summary>
        protected uint SessionID;

        /// <summary>
        /// Internal constructor for a Session, which handles all requests and RemoteField communication.
        /// </summary>
        /// <param name="parent"></param>
        /// <param name="job"></param>
        internal DownloadManagerFileSession(HandleScheduleDownloadManagerJobs<T, U> parent, DownloadManagerJob job)
        {
            // The parent's exclusion list is read once here; devices excluded later still stay in
            // this session.
            Parent = parent;
            Job = job;

            // Every job device gets a progress entry, but only non-excluded ones enter the
            // adjusted list, so Devices can be shorter than Job.Devices.
            AdjustedDeviceList = new List<RemoteFieldDevice>(job.Devices.Count);
            _LastDeviceUpdates = new Dictionary<RemoteFieldDevice, FileProgressUpdate>(job.Devices.Count);

            foreach (var device in job.Devices)
            {
                FileProgressUpdate.FileProgressStatus startingStatus;

                if (parent.DeviceExclusions.Contains(device))
                {
                    startingStatus = FileProgressUpdate.FileProgressStatus.Skipped;
                }
                else
                {
                    AdjustedDeviceList.Add(device);
                    startingStatus = FileProgressUpdate.FileProgressStatus.None;
                }

                // Excluded devices start as Skipped so they can count as finished in InProgress;
                // the others start at None with zero percent.
                _LastDeviceUpdates[device] = new FileProgressUpdate(startingStatus, device, job.GetFileOids(), 0, null);
            }
        }

        /// <summary>
        /// Gets the DownloadManagerJob object.
        /// </summary>
        public DownloadManagerJob Job { get; }

        /// <summary>
        /// Gets the devices for this <see cref="DownloadManagerFileSession{T,U}"/>.
        /// </summary>
        public IReadOnlyCollection<RemoteFieldDevice> Devices => AdjustedDeviceList;

        /// <summary>
        /// Gets the primary device, which is the 0th in Devices.
        /// </summary>
        public RemoteFieldDevice PrimaryDevice => AdjustedDeviceList[0];

        /// <summary>
        /// Gets a Boolean indicating whether the session is still in progress.
        /// </summary>
        public bool InProgress
        {
            get
            {
                // Once disposed, the session reports not in progress even if some device never
                // reached a finished status.
                if (Ended)
                {
                    return false;
                }

                // Skipped devices are included here, so a session with only excluded devices is
                // never in progress.
                return _LastDeviceUpdates.Values.Any(x => !x.Status.IsFinished());
            }
        }

        /// <summary>
        /// Unlike InProgress, this ignores Ended and checks every tracked device, excluded ones
        /// too.
        /// </summary>
        public bool MoreDataToSend
        {
            get
            {
                return _LastDeviceUpdates.Values.Any(x => x.Status.NeedsToSendMoreData());
            }
        }

        public IReadOnlyDictionary<RemoteFieldDevice, FileProgressUpdate> LastDeviceUpdates => _LastDeviceUpdates;

        /// <summary>
        /// Gets/sets the device or object that represents the active Downloda Manager object receiving our communications.
        /// </summary>
        public GarvevexObjectReference TrueDownloadManager
        {
            get
            {
                // Only StartSession sets this, so any use before a successful start throws instead
                // of sending to a null target.
                if (_TrueDownloadManager is null)
                {
                    throw new InvalidOperationException("Cannot consume Download Manager before it is initialized");
                }

                return _TrueDownloadManager;
            }
            set
            {
                // Null is refused so that a non-null backing field always means the start-session
                // reply named a manager.
                _TrueDownloadManager = value ?? throw new ArgumentNullException();
            }
        }

        /// <summary>
        /// Gets a Boolean indicating whether the transfer has ended.
        /// </summary>
        internal bool Ended { get; private set; }

        /// <summary>
        /// Options transfer request logging level.
        /// </summary>
        public LogLevel TransferRequestLogLevel
        {
            get
            {
                return _TransferRequestLogLevel;
            }
            set
            {
                // LogLevel.None is refused because the level is handed straight to outgoing
                // requests as the level to log at, and None would not log.
                if (value == LogLevel.None)
                {
                    throw new ArgumentOutOfRangeException("Value for " + nameof(TransferRequestLogLevel) + " was LogLevel.None which is not a valid level for logging.");
                }

                _TransferRequestLogLevel = value;
            }
        }

        /// <summary>
        /// Optional transfer response logging level.
        /// </summary>
        public LogLevel TransferResponseLogLevel
        {
            get
            {
                return _TransferResponseLogLevel;
            }
            set
            {
                if (value == LogLevel.None)
                {
                    throw new ArgumentOutOfRangeException("Value for " + nameof(TransferResponseLogLevel) + " was LogLevel.None which is not a valid level for logging.");
                }

                _TransferResponseLogLevel = value;
            }
        }

        /// <summary>
        /// Generates a ListOf used to configure the scope of the Transfer Session.
        /// </summary>
        /// <returns></returns>
        protected abstract ListOf GenerateAttributeMatchList();

        /// <summary>
        /// Invoked when Trunk Status indicates a state change.
        /// </summary>
        /// <param name="statusCode"></param>
        /// <param name="cancellationToken"></param>
        /// <returns></returns>
        protected abstract Task ProcessTrunkWork(DownloadManagerStatus statusCode, CancellationToken cancellationToken);

        /// <summary>
        /// Disposes all resources of the <see cref="DownloadManagerFileSession{T,U}"/>.
        /// </summary>
        public virtual void Dispose()
        {
            Ended = true;
        }

        /// <summary>
        /// Internal Start Session command, which sends the request to initiate the Download Manager session. This command
        /// is performed only on the Primary Device given by the job request.
        /// </summary>
        /// <param name="initialDownloadManager"></param>
        /// <param name="cancellationToken"></param>
        /// <returns></returns>
        internal async Task<uint> StartSession(GarvevexObjectReference initialDownloadManager, CancellationToken cancellationToken)
        {
            // The session needs at least one device, because PrimaryDevice and the start
            // parameters read the first entry.
            if (AdjustedDeviceList.Count == 0)
            {
                throw new InvalidOperationException("StartSession was invoked, but there are no devices to include in the session");
            }

            // This stays null unless the reply has more than two values; the null check after
            // parsing then rejects the reply.
            uint? sessionID = null;

            //Send request for Start Session
            var dataValues = await Parent.Bus.Submit(SendCommand.InternalCommand(initialDownloadManager, StartSessionCommand, new IDataTypeValue[] { new List(BuildStartSessionParameters()) }), cancellationToken);
            DownloadManagerStatus status;
            DownloadManagerError error;
            try
            {
                var firstResult = dataValues[0].ChangeType<List>();
                status = firstResult[0].ChangeType<DownloadManagerStatus>();
                error = firstResult[1].ChangeType<DownloadManagerError>();
                // A short reply still has its status and error read, so a failure status can be
                // reported before the missing manager and session values are.
                if (dataValues.Count > 2)
                {
                    TrueDownloadManager = GarvevexObjectReference.Parse(dataValues[1].ToString());

                    //If nonzero, we now hold the actual D.MAN OID
                    sessionID = dataValues[2].ChangeType<uint>();
                }
            }
            catch (Exception ex)
            {
                throw new UnexpectedDataException(dataValues, ex);
            }

            // A zero status means refusal; it is checked before the missing-data check so the real
            // error code is the one thrown.
            if (status == 0)
            {
                if (error == DownloadManagerError.ServerBusy)
                {
                    throw new DownloadManagerBusyException();
                }
                else
                {
                    throw new DownloadManagerException((uint)error);
                }
            }

            // Both the manager reference and a session ID must have come back, or later upload and
            // status calls would have no target or session.
            if (_TrueDownloadManager is null || !sessionID.HasValue)
            {
                throw new UnexpectedDataException(dataValues, "The Download Manager did not yield an actionable Start Session result");
            }

            // Subclasses see the raw reply before SessionID is stored, so anything they throw
            // leaves SessionID unchanged.
            await ProcessAdditionalStartSessionReplyInfo(dataValues);

            SessionID = sessionID.Value;

            return SessionID;
        }

        protected virtual Task ProcessAdditionalStartSessionReplyInfo(IList<IDataTypeValue> startSessionReply)
        {
            return Task.CompletedTask;
        }

        internal virtual IEnumerable<IDataTypeValue> BuildStartSessionParameters()
        {
            // Only MS/TP devices supply MAC addresses; other device types in the list add nothing
            // to the address list.
            var mstpEquipment = AdjustedDeviceList.OfType<MstpDevice>();
            if (!mstpEquipment.Any())
            {
                //This should default to 0.
                mstpEquipment = new MstpDevice[] { new MstpDevice(0) };
            }

            // The order of these values is the order the start command expects, and subclass
            // extras are appended after them.
            var returnList = new List<IDataTypeValue>(12)
            {
                //Primary Equipment/device. I cannot think of a reason to target a different index
                new UnsignedShort((ushort)Job.Devices[0].TrunkNumber),
                new DataTypes.String(Parent.ClientID),

                //0: Start over and only work with the targeted segment
                new EnumMember(0),

                //Criteria for matching files/directories during backup jobs and the like
                GenerateAttributeMatchList(),

                //The type of job being run
                new EnumMember((ushort)Job.LoadType),

                //The MAC addresses of the equipment involved
                new List(mstpEquipment.Select(d => (IDataTypeValue)new UnsignedShort((ushort)d.MacAddress))),
                new UnsignedShort((ushort)(mstpEquipment.FirstOrDefault()?.RouterAddress ?? 255))
            };

            // Extra parameters are always appended after the seven base values, never put between
            // them.
            returnList.AddRange(GenerateAdditionalStartSessionParameters());

            return returnList;
        }

        protected virtual IEnumerable<IDataTypeValue> GenerateAdditionalStartSessionParameters()
        {
            return List.Empty;
        }

        /// <summary>
        /// Processes Trunk Status results. There are two things that happen here: 1) get the progress percentage, and
        /// 2) determine what if any progress changed related to file transitions. 
        /// </summary>
        /// <param name="trunkStatus"></param>
        /// <param name="cancellationToken"></param>
        /// <returns></returns>
        internal async Task<(FileProgressUpdate StatusUpdate, bool StatusUpdateDifferent)> ProcessTrunkStatus(List trunkStatus, CancellationToken cancellationToken)
        {
            uint statusMacAddress;
            uint instanceNumber = 0;
            cancellationToken.ThrowIfCancellationRequested();

            ushort progressPercentage;
            DownloadManagerError jobError;
            DownloadManagerStatus status;
            RemoteFieldDevice currentDevice;

            try
            {
                // Status for another session is rejected as unexpected data instead of being
                // applied to this session's devices.
                if (trunkStatus[0].ChangeType<UnsignedLong>() != SessionID)
                {
                    throw new UnexpectedDataException(trunkStatus, "Received trunk status for some other session");
                }

                statusMacAddress = trunkStatus[1].ChangeType<UnsignedLong>(); //Target device MAC address

                //Status Build 2: FE 00 09 02 02 00 04 09 01 02 00 00 09 01 01 // 0
                //Normalized   3: {2, {4, 0, 1}, {0, 0}}
                var innerList = trunkStatus[2].ChangeType<List>();
                status = innerList[0].ChangeType<DownloadManagerStatus>();
                jobError = innerList[1].ChangeType<DownloadManagerError>();

                //Trunk State: [ 2 { 2, 0 }[ 0 0 ][ 0 0 ]]     
                var percentageList = trunkStatus[4].ChangeType<List>();
                // Both entries are converted only to check their type; a bad value throws and
                // becomes UnexpectedDataException.
                percentageList[0].ChangeType<ushort>(); //Element 0 = current index
                percentageList[1].ChangeType<ushort>(); //Element 1 = last index (or 0 at the end)

                //Normalized: {2, {(2, 0), (0,0), (0, 0)}}

                //Overall progress percentage
                progressPercentage = trunkStatus[5].ChangeType<ushort>();

                // The seventh value is optional; without it the instance number stays 0.
                if (trunkStatus.Count > 6)
                {
                    instanceNumber = (uint)(trunkStatus[6] as BACoid).Instance;
                }
            }
            catch (UnexpectedDataException)
            {
                // Rethrown as it is so the session-mismatch message is not wrapped a second time.
                throw;
            }
            catch (Exception ex)
            {
                throw new UnexpectedDataException(trunkStatus, ex);
            }

            //Wow, what a mess. Build an object reference, right?
            currentDevice = FromStatusAddresses(statusMacAddress, instanceNumber);

            //Is it something we actually care about?
            if (!_LastDeviceUpdates.ContainsKey(currentDevice))
            {
                // A reported device must be one of the job's devices, excluded ones included, or
                // the reply is rejected.
                throw new UnexpectedDataException(trunkStatus, $"Got information on a device we did not expect ({currentDevice})");
            }

            //Error information
            DownloadManagerError? error = null;

            // An error of None is stored as null, so updates with and without None compare alike.
            if (jobError != DownloadManagerError.None)
            {
                error = jobError;
            }

            var statusUpdate = new FileProgressUpdate(status.ToFileProgressStatus(progressPercentage), currentDevice, Job.GetFileOids(), progressPercentage, error);

            bool statusUpdateDifferent = true;

            // The new update is still stored below even when it equals the last one; only the flag
            // shows whether anything changed.
            if (_LastDeviceUpdates[currentDevice].Equals(statusUpdate))
            {
                //Don't send this one.
                statusUpdateDifferent = false;
            }

            _LastDeviceUpdates[currentDevice] = statusUpdate;

            Parent.Log.LogInformation("GetTrunkStatus for {device}: {progressPercentage}% {status} ({errorCode})", currentDevice, progressPercentage, status, error);

            // Subclass work, such as pulling the next block, runs only after the update is
            // recorded and logged.
            await ProcessTrunkWork(status, cancellationToken);

            return (statusUpdate, statusUpdateDifferent);
        }

        /// <summary>
        /// Flags a device as being completed.
        /// </summary>
        /// <param name="device"></param>
        /// <returns></returns>
        internal FileProgressUpdate RecordDeviceComplete(RemoteFieldDevice device)
        {
            // The stored update is replaced with a copy made from it; the device must already be
            // tracked, or the lookup throws.
            var update = new FileProgressUpdate(_LastDeviceUpdates[device], true);
            _LastDeviceUpdates[device] = update;
            return update;
        }

        /// <summary>
        /// Generates a RemoteFieldDevice based on an MAC address and Object Instance.
        /// </summary>
        /// <param name="macAddress"></param>
        /// <param name="instanceNumber"></param>
        /// <returns></returns>
        /// <exception cref="NotImplementedException"></exception>
        private RemoteFieldDevice FromStatusAddresses(uint macAddress, uint? instanceNumber)
        {
            // The type of the first job device decides how to read the address, so jobs are
            // assumed to hold one device type.
            if (Job.Devices[0] is MstpDevice)
            {
                return (Job.Devices[0] as MstpDevice).WithMacAddress(macAddress);
            }
            else if (Job.Devices[0] is BACnetDevice && instanceNumber.HasValue)
            {
                return (Job.Devices[0] as BACnetDevice).WithInstanceNumber(instanceNumber.Value);
            }
            else
            {
                throw new NotImplementedException("Don't know how to form a device reference object");
            }
        }
    }
}
