using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// This is the base class for download manager scheduling requests.
    /// </summary>
    public abstract class ScheduleDownloadManagerJobs<T> : Request<IEnumerable<T>> where T : DownloadManagerJobResult
    {
        /// <summary>
        /// How frequently should we poll the supervisor to see if the file transfer is done.
        /// </summary>
        private int _PollInterval = 1000;

        /// <summary>
        /// Client may override the download manager client ID used to load the device. Note that it must be unique for
        /// each current session on each FEP or loading will fail in an unexpected way.
        /// </summary>
        private string _ClientID = Guid.NewGuid().ToString();

        /// <summary>
        /// Measured in seconds, unlike PollInterval, which is in milliseconds.
        /// </summary>
        private long _InactivityTimeout = 180;

        /// <summary>
        /// Number of calls made after the download manager reports cancelled before we stop talking
        /// to it.
        /// </summary>
        private long _DownloadManagerStuckBugCallLimit = 30;

        private IProgress<FileProgressUpdate> _FileProgress;

        /// <summary>
        /// Left at default(LogLevel), which is LogLevel.Trace, the default stated in the property
        /// docs.
        /// </summary>
        private LogLevel _TransferRequestLogLevel;

        private LogLevel _TransferResponseLogLevel = LogLevel.Information;

        /// <summary>
        /// Must stay positive; the setter rejects zero and negative values.
        /// </summary>
        private int _MaximumSimultaneousSessions = 6;

        private GarvevexObjectReference _DownloadManager;

        private readonly List<DownloadManagerJob> _Jobs;

        /// <summary>
        /// Create a download manager request with no jobs scheduled.
        /// </summary>
        public ScheduleDownloadManagerJobs(params DownloadManagerJob[] jobs)
        {
            // A null array is rejected; an empty one yields a schedule that Validate will later
            // refuse.
            if (jobs == null)
            {
                throw new ArgumentNullException(nameof(jobs));
            }

            // Each job is validated and frozen by AddJob, so an invalid job throws out of the
            // constructor.
            _Jobs = new List<DownloadManagerJob>(jobs.Length);

            AddJobs(jobs);
        }

        /// <summary>
        /// Create a download manager request
        /// </summary>
        public ScheduleDownloadManagerJobs()
        {
            _Jobs = new List<DownloadManagerJob>();
        }

        /// <summary>
        /// If it is known that a certain amount of time will pass before the transfers will complete, the caller may
        /// specify an initial poll interval to wait. This can help reduce the number of status requests during the
        /// transfer if loads are going to be particularly lengthy. The total amount of time spent waiting should be
        /// subtracted from the transfer timeout to get correct timeout accuracy.
        /// </summary>
        public int PollInterval
        {
            get => _PollInterval;

            set
            {
                // Zero is accepted, so polling may run with no delay between requests.
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException($"Only non-negative values are accepted for {nameof(PollInterval)}");
                }

                _PollInterval = value;
            }
        }

        /// <summary>
        /// Will get called everytime the status of a transfer changes. This value is null by default, and nothing will
        /// be reported back to the client unless a value is specified by the consumer. This property is obsolete and
        /// users should use the FileProgress property instead
        /// </summary>
        [Obsolete("Progress is deprecated, use FileProgress going forward")]
        public IProgress<FileProgressUpdate> Progress { get => FileProgress; set => FileProgress = value; }

        /// <summary>
        /// Will get called everytime the status of a load changes. This value is null by default, and nothing will
        /// be reported back to the client unless a value is specified by the consumer.
        /// </summary>
        public IProgress<FileProgressUpdate> FileProgress { 
            get => _FileProgress; 
            set 
            {
                // Like the other transfer settings, this cannot change once the request is
                // submitted.
                ThrowIfSubmitted();
                _FileProgress = value;
            } 
        }

        /// <summary>
        /// Get a list of devices that this schedule includes sessions to.
        /// </summary>
        public IReadOnlyList<DownloadManagerJob> Jobs => _Jobs;

        /// <summary>
        /// Client may override the download manager client ID used to load the device. Note that it must be unique for
        /// each current session on each FEP or loading will fail in an unexpected way.
        /// </summary>
        public string ClientID
        {
            get => _ClientID;
            set
            {
                // A null or empty ID is rejected because the ID must uniquely identify the session
                // on the FEP.
                if (string.IsNullOrEmpty(value))
                    throw new ArgumentException("Cannot set ClientID to be null or empty.");

                _ClientID = value;
            }
        }

        /// <summary>
        /// FEPs (Especially ECC) will sometimes get stuck in a loop while the download manager is trying to stop
        /// performing the loads after the call to Cancel (Either due to a bug, or due to a poorly configured inactivity
        /// timeout). When a FEP gets stuck in this mode, we must safely hang up on the download manager and our downloads
        /// will eventually be cancelled. This property specifies the number of calls after the download manager reports
        /// cancelled as being true at which point we will stop trying to talk to it and skip to the load down phase.
        /// </summary>
        public long DownloadManagerStuckBugCallLimit
        {
            get => _DownloadManagerStuckBugCallLimit;

            set
            {
                // The range is checked before the submitted state, so a bad value throws
                // ArgumentOutOfRangeException even after submission.
                if (value <= 0)
                {
                    throw new ArgumentOutOfRangeException($"Only positive values are accepted for {nameof(DownloadManagerStuckBugCallLimit)}");
                }

                ThrowIfSubmitted();
                _DownloadManagerStuckBugCallLimit = value;
            }
        }

        /// <summary>
        /// While the transfer is running, we will periodically indicate to the download manager that the transfer seems
        /// to still be progressing with the expectation that it informs us when it fails. If it doesn't do this, then
        /// we will expect the transfer to timeout after this number of seconds. This does not guarantee a precise
        /// amount of time before we notice a transfer is stuck, because we are scheduling all tranfers together within
        /// a request. This property is not effected by <see cref="ScheduleDownloadManagerJobs{T}.PollInterval"/> which controls how often we
        /// actually poll the FEP to see if all transfers are done.
        /// </summary>
        public long InactivityTimeout
        {
            get => _InactivityTimeout;

            set
            {
                if (value <= 0)
                {
                    throw new ArgumentOutOfRangeException($"Only positive values are accepted for {nameof(InactivityTimeout)}");
                }

                ThrowIfSubmitted();
                _InactivityTimeout = value;
            }
        }

        /// <summary>
        /// For downloads intending to go through an IP converter (ex. <see cref="LonIpConverter"/>, we should specify this value
        /// when running in Release and <see cref="TransferRequestLogLevel"/> is <see cref="LogLevel.Trace"/>. When transfers go through converters, we don't currently
        /// have enough information on UDT/file types to make this substitution for writes, and it needs to be redacted.
        /// Failure to specify this value, may leak sensitive information into log files if released the trace level
        /// to the customer is enabled.
        /// </summary>
        public bool TransferRequestHasBeenRedactedForSensitiveInformation { get; set; }

        /// <summary>
        /// For downloads intending to go through an IP converter (ex. <see cref="LonIpConverter"/>, we should specify this value
        /// when running in Release and <see cref="TransferResponseLogLevel"/> is <see cref="LogLevel.Trace"/>. This value has a different set of
        /// redaction rules than <see cref="TransferRequestHasBeenRedactedForSensitiveInformation"/>. Failure to specify this
        /// value, may leak sensitive information into log files if released the trace level
        /// to the customer is enabled.
        /// </summary>
        public bool TransferResponseHasBeenRedactedForSensitiveInformation { get; set; }

        /// <summary>
        /// Because the payloads send to and from the download manager can be very large, this value defaults to <see cref="LogLevel.Trace"/>.
        /// If transfer requests appear in your telemetry application insight, you should consider changing this log
        /// level. <see cref="LogLevel.None"/> is not accepted.
        /// </summary>
        public LogLevel TransferRequestLogLevel
        {
            get => _TransferRequestLogLevel;

            set
            {
                // None is refused because these payloads must always be logged at some real level.
                if (value == LogLevel.None)
                {
                    throw new ArgumentOutOfRangeException($"Value for {nameof(TransferRequestLogLevel)} was LogLevel.None which is not a valid level for logging.");
                }

                _TransferRequestLogLevel = value;
            }
        }

        /// <summary>
        /// Because the payloads send to and from the download manager can be very large, this value defaults to <see cref="LogLevel.Information"/>.
        /// If transfer responses appear in your telemetry application insight, you should consider changing this log
        /// level. <see cref="LogLevel.None"/> is not accepted.
        /// </summary>
        public LogLevel TransferResponseLogLevel
        {
            get => _TransferResponseLogLevel;

            set
            {
                if (value == LogLevel.None)
                {
                    throw new ArgumentOutOfRangeException($"Value for {nameof(TransferResponseLogLevel)} was LogLevel.None which is not a valid level for logging.");
                }

                _TransferResponseLogLevel = value;
            }
        }
        /// <summary>
        /// Scheduling this many simultaneous transfers will result in an error if going through an OSC that has an unexpectedly low total resource counts.
        /// </summary>
        public int MaximumSimultaneousSessions
        {
            get => _MaximumSimultaneousSessions;
            set
            {
                // Unlike most settings here, this one can still be changed after submission,
                // because ThrowIfSubmitted is not called.
                if (value <= 0 )
                {
                    throw new ArgumentOutOfRangeException($"{nameof(MaximumSimultaneousSessions)} must be positive");
                }
                _MaximumSimultaneousSessions = value;
            }
        }

        /// <summary>
        /// Specify the device to send our requests to if it is different from the one specified in the request.
        /// </summary>
        public GarvevexObjectReference DownloadManager
        {
            get => _DownloadManager;

            set
            {
                ThrowIfSubmitted();
                _DownloadManager = value;
            }
        }

        /// <summary>
        /// Get the supervisor common to all sessions.
        /// </summary>
        public GarvevexDevice Supervisor { get; protected set; }

        /// <summary>
        /// Get the trunk common to all sessions.
        /// </summary>
        public uint TrunkNumber { get; protected set; }

        public virtual void AddJob(DownloadManagerJob job)
        {
            ThrowIfSubmitted();
            // Freezing happens before the trunk check, so a job rejected for a trunk mismatch
            // stays frozen and cannot have files added.
            job.ValidateAndFreeze();

            // Only Devices[0] of each job is compared, and the first job added fixes the
            // Supervisor and TrunkNumber for the whole schedule.
            if (_Jobs.Count > 0)
            {
                // Don't allow bad scheduling across different trunks
                if (job.Devices[0].Supervisor != Supervisor || job.Devices[0].TrunkNumber != TrunkNumber)
                {
                    throw new InvalidOperationException("Cannot add sessions across different trunks");
                }
            }
            else
            {
                // Copy the device from the first job added
                Supervisor = job.Devices[0].Supervisor;
                TrunkNumber = job.Devices[0].TrunkNumber;
            }

            // A job is appended only after every check has passed, so a failed add leaves the list
            // unchanged.
            _Jobs.Add(job);
        }

        public void AddJobs(IEnumerable<DownloadManagerJob> jobs)
        {
            // Jobs are added one at a time; if one fails, the jobs before it stay added.
            foreach (var j in jobs)
            {
                AddJob(j);
            }
        }

        public override void Validate(ILogger log)
        {
            // An empty schedule is rejected here, since both constructors allow one to be created.
            if (_Jobs.Count == 0)
            {
                throw new InvalidOperationException($"No sessions were submitted to the schedule");
            }

            foreach (var s in Jobs)
            {
                // Supervisor may be null, so it is logged through ?. to avoid throwing in the
                // debug log.
                log.LogDebug("Schedule includes transfer involving Supervisor[{supervisor}:{trunkNumber}] Devices:{devices}", s.Devices[0].Supervisor?.ToString(), s.Devices[0].TrunkNumber, string.Join(",", s.Devices.Select(x => x.DeviceFragment)));
            }
        }

        public abstract void ReportProgress(IEnumerable<DownloadManagerJob> jobs);
    }
}
