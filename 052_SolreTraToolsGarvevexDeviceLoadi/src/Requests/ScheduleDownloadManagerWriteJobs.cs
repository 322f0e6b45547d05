/*
 * Schedules write jobs on the download manager. Only write jobs are accepted; each one passes to
 * the base class, which freezes it and keeps all jobs on one supervisor and trunk. Progress
 * reports are passed on to a typed JobProgress callback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.DeviceMessaging;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// Represents a request to schedule upload/backup download manager sessions.
    /// </summary>
    public class ScheduleDownloadManagerWriteJobs : ScheduleDownloadManagerJobs<DownloadManagerWriteJobResult>
    {
        public ScheduleDownloadManagerWriteJobs() { }

        public IProgress<IEnumerable<DownloadManagerWriteJob>> JobProgress { get => _JobProgress; set 
            { 
                ThrowIfSubmitted();
                _JobProgress = value;
            } }

        /// <summary>
        /// Get a list of devices that this schedule includes sessions to.
        /// </summary>
        public new IReadOnlyList<DownloadManagerWriteJob> Jobs => base.Jobs.Cast<DownloadManagerWriteJob>().ToList();

        /// <summary>
        /// This override catches the untyped entry point, including the base AddJobs, so a read job
        /// is rejected before any base validation runs.
        /// </summary>
        public override void AddJob(DownloadManagerJob job)
        {
            if(job is DownloadManagerWriteJob)
            {
                base.AddJob(job);
            }
            else
            {
                throw new ArgumentException("Job must be a write job.", nameof(job));
            }
        }

        /// <summary>
        /// Chosen by overload resolution when the argument is statically a write job, so the type
        /// check is skipped.
        /// </summary>
        public void AddJob(DownloadManagerWriteJob job)
        {
            base.AddJob(job);
        }

        public void AddJobs(IEnumerable<DownloadManagerWriteJob> jobs)
        {
            foreach(var j in jobs)
            {
                AddJob(j);
            }
        }

        private IProgress<IEnumerable<DownloadManagerWriteJob>> _JobProgress;

        public override void ReportProgress(IEnumerable<DownloadManagerJob> jobs)
        {
            // Cast is lazy; items are converted only when the progress handler enumerates them.
            JobProgress?.Report(jobs.Cast<DownloadManagerWriteJob>());
        }
    }
}
