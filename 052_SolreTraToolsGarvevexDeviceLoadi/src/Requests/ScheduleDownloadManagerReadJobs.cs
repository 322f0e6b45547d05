using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// Represents a request to schedule upload download manager sessions.
    /// </summary>
    public class ScheduleDownloadManagerReadJobs : ScheduleDownloadManagerJobs<DownloadManagerReadJobResult>
    {
        public ScheduleDownloadManagerReadJobs() { }

        public IProgress<IEnumerable<DownloadManagerReadJob>> JobProgress { get => _JobProgress; set 
            { 
                ThrowIfSubmitted();
                _JobProgress = value;
            } }

        /// <summary>
        /// Called when a file is completely read from an end device. Stream can be used, but must not be stored because
        /// its resources will be cleaned up when this method returns.
        /// </summary>
        public ReadFileComplete FileCompleteCallback
        {
            get => _FileCompleteCallback;
            set
            {
                ThrowIfSubmitted();
                _FileCompleteCallback = value;
            }
        }

        /// <summary>
        /// Get a list of devices that this schedule includes sessions to.
        /// </summary>
        public new IReadOnlyList<DownloadManagerReadJob> Jobs => base.Jobs.Cast<DownloadManagerReadJob>().ToList();

        /// <summary>
        /// The untyped overload from the base enforces the job type at runtime, because base
        /// members can pass any DownloadManagerJob.
        /// </summary>
        public override void AddJob(DownloadManagerJob job)
        {
            if (job is DownloadManagerReadJob)
            {
                base.AddJob(job);
            }
            else
            {
                throw new ArgumentException("Job must be a read job.", nameof(job));
            }
        }

        /// <summary>
        /// This overload is chosen at compile time for typed read jobs, so no type check is needed.
        /// </summary>
        public void AddJob(DownloadManagerReadJob job)
        {
            base.AddJob(job);
        }

        public void AddJobs(IEnumerable<DownloadManagerReadJob> jobs)
        {
            foreach (var j in jobs)
            {
                AddJob(j);
            }
        }

        private IProgress<IEnumerable<DownloadManagerReadJob>> _JobProgress;

        private ReadFileComplete _FileCompleteCallback;
        /// <summary>
        /// Progress is dropped when JobProgress is null; the cast holds because AddJob only accepts
        /// read jobs.
        /// </summary>
        public override void ReportProgress(IEnumerable<DownloadManagerJob> jobs)
        {
            JobProgress?.Report(jobs.Cast<DownloadManagerReadJob>());
        }
        /// <summary>
        /// The stream is valid only during the callback and must not be stored.
        /// </summary>
        public delegate void ReadFileComplete(RemoteFieldDevice device, FileOid fileId, Stream fileStream);
    }
}
