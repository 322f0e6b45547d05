/*
 * Specializes the generic job handler for write jobs: it turns each scheduled job into a write
 * file session, and each finished session into a write job result.
 */
using SolreTra.Tools.Garvevex.DataTypes.Defaults;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DataTypes.Extensions;
using SolreTra.Tools.Garvevex.DataTypes.Serializer;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Switchboard;
using System;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers
{
    /// <summary>
    /// A request handler able to manage Download Manager write file jobs.
    /// </summary>
    public class HandleScheduleDownloadManagerWriteJobs : HandleScheduleDownloadManagerJobs<ScheduleDownloadManagerWriteJobs, DownloadManagerWriteJobResult>
    {
        /// <summary>
        /// Builds the session for a job; only a DownloadManagerWriteJob is accepted, so passing any
        /// other job type throws ArgumentException naming job.
        /// </summary>
        internal override DownloadManagerFileSession<ScheduleDownloadManagerWriteJobs, DownloadManagerWriteJobResult> CreateFileSession(DownloadManagerJob job)
        {
            if (job is DownloadManagerWriteJob write)
                return new DownloadManagerWriteFileSession(this, write);

            throw new ArgumentException($"The job in question must be a write job.", nameof(job));
        }

        /// <summary>
        /// Wraps a write session together with the exception passed in as a write result; any other
        /// session type throws ArgumentException naming session.
        /// </summary>
        internal override DownloadManagerWriteJobResult CreateJobResult(DownloadManagerFileSession<ScheduleDownloadManagerWriteJobs, DownloadManagerWriteJobResult> session, Exception ex)
        {
            if (session is DownloadManagerWriteFileSession write)
                return new DownloadManagerWriteJobResult(write, ex);

            throw new ArgumentException($"The session in question must be a write file session.", nameof(session));
        }
    }
}
