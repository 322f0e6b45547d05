using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.DeviceMessaging;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// Represents an individual Download Manager job
    /// </summary>
    public abstract class DownloadManagerJob
    {
        /// <summary>
        /// These hold the supervisor and trunk of the first device added, and every later device
        /// must match both.
        /// </summary>
        private GarvevexDevice _DeviceSupervisor;
        private uint _DeviceTrunk;
        /// <summary>
        /// Once set, the device list and files can no longer change, and it is never cleared, so a
        /// job can be validated and submitted only once.
        /// </summary>
        private bool Frozen;
        
        /// <summary>
        /// Returns the <see cref="DownloadManagerLoadType"/> for this operation
        /// </summary>
        public abstract DownloadManagerLoadType LoadType { get; }

        /// <summary>
        /// Gets the list of file oids (corresponding to each file) in this job
        /// </summary>
        internal abstract IReadOnlyCollection<FileOid> GetFileOids();

        /// <summary> By specifying a model name, this allows us to delayed validation of the devices in the request </summary>
        protected DownloadManagerJob(string modelName, IEnumerable<RemoteFieldDevice> devices)
        {
            // The model name is only informational, but null is still rejected so that later
            // formatting and lookups can rely on it.
            ModelName = modelName ?? throw new ArgumentNullException(nameof(modelName));
            if (devices == null)
            {
                throw new ArgumentNullException(nameof(devices));
            }

            // Devices are added one by one through AddDevice, so the duplicate and
            // same-supervisor-and-trunk rules apply to constructor input as well; a bad device
            // part way through aborts construction.
            foreach (var device in devices)
            {
                if (device == null)
                {
                    throw new ArgumentException("No devices should be null");
                }

                AddDevice(device);
            }
        }

        /// <summary>
        /// The unqualified model name of the files contained within this job - this is *just* 
        /// informational and not truly used for any processing.  This can be looked up / set
        /// for you, for example, by <see cref="RemoteFieldDeviceExtensions.ReadDeviceInformationAsync"/>
        /// </summary>
        public string ModelName { get; set; }

        /// <summary>
        /// The priority of the operation, where a large number means a higher priority
        /// </summary>
        public int Priority { get; set; }

        /// <summary>
        /// Indicates if this job has been successfully submitted to Download Manager,
        /// which is only valid to route the responses
        /// </summary>
        public bool Scheduled { get; private set; }

        ///<summary>List of devices being worked on by this job</summary>
        private readonly List<RemoteFieldDevice> _DeviceList = new List<RemoteFieldDevice>();

        /// <summary> 
        /// The devices being worked on by this job
        /// </summary>
        public IReadOnlyList<RemoteFieldDevice> Devices => _DeviceList;

        /// <summary> Indicates if the device list contains any MS/TP devices </summary>
        public bool IsMstp => _DeviceList.Count > 0 && _DeviceList[0] is MstpDevice;

        /// <summary>Adds a single device to this subrequest job</summary>
        /// <param name="device">The specified device</param>
        public void AddDevice(RemoteFieldDevice device)
        {
            ThrowIfFrozen();
            
            // The first device fixes the supervisor and trunk for the whole job, and this is why
            // IsMstp only needs to look at the first entry.
            if (_DeviceList.Count == 0)
            {
                _DeviceSupervisor = device.Supervisor;
                _DeviceTrunk = device.TrunkNumber;
                _DeviceList.Add(device);
            }
            else if (_DeviceList.Contains(device))
            {
                throw new ArgumentException($"The added device is already in the request. Given: Trunk {device.TrunkNumber}, Supervisor {device.Supervisor}");
            }
            else if (device.Supervisor == _DeviceSupervisor && device.TrunkNumber == _DeviceTrunk)
            {
                _DeviceList.Add(device);
            }
            else
            {
                throw new ArgumentException(
                    "Can't add a new device that doesn't match the established supervisor and trunk number. " +
                    $"Given: Trunk {device.TrunkNumber}, Supervisor {device.Supervisor} | " +
                    $"Established: Trunk {_DeviceTrunk}, Supervisor {_DeviceSupervisor}");
            }
        }

        /// <summary> Marks this job as scheduled (technically meaning mid-sent). This is primarily
        /// used internally, however it can be used to "fake" a request by marking the job as complete</summary>
        public void MarkScheduled()
        {
            // Scheduling requires a frozen job, so a job marked scheduled can never be changed
            // afterwards.
            if (!Frozen)
            {
                throw new InvalidOperationException("This job hasn't been ValidatedAndFrozen yet");
            }
            
            Scheduled = true;
        }

        /// <summary>
        /// Checks for a valid state and freezes the job from further alteration
        /// </summary>
        internal virtual void ValidateAndFreeze()
        {
            // A second call fails even when the first succeeded, which stops one job from being
            // submitted twice.
            if (Frozen)
            {
                throw new InvalidOperationException("Cannot submit a job once it has been frozen or submitted previously");
            }

            // An empty job is rejected here and not at construction, so callers may build a job
            // first and add devices later.
            if (_DeviceList.Count <= 0)
            {
                throw new InvalidOperationException("At least one device must be specified");
            }
            
            // The freeze is set last, so a job that fails validation stays editable and can be
            // fixed and validated again.
            Frozen = true;
        }

        /// <summary>
        /// Throws <see cref="InvalidOperationException"/> if <see cref="ValidateAndFreeze"/>
        /// has already been called on this job.
        /// </summary>
        protected void ThrowIfFrozen()
        {
            if (Frozen)
            {
                throw new InvalidOperationException("This subrequest has been frozen, no further information can be added to it");
            }
        }

        /// <summary>
        /// Throws <see cref="InvalidOperationException"/> if <see cref="ValidateAndFreeze"/>
        /// hasn't been called on this job.
        /// </summary>
        protected void ThrowIfNotFrozen()
        {
            if (!Frozen)
            {
                throw new InvalidOperationException("This subrequest has not been frozen, which is required for this action");
            }
        }
    }
}
