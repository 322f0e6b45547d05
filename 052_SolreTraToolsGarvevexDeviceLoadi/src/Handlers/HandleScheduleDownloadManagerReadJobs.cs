/*
 * Specializes the generic job handler for read jobs: it turns each scheduled job into a read file
 * session, and each finished session into a read job result.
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
    /// A request handler able to manage Download Manager read file jobs.
    /// </summary>
    public class HandleScheduleDownloadManagerReadJobs : HandleScheduleDownloadManagerJobs<ScheduleDownloadManagerReadJobs, DownloadManagerReadJobResult>
    {
        /// <summary>
        /// Builds the session for a job; only a DownloadManagerReadJob is accepted, so passing any
        /// other job type throws ArgumentException naming job.
        /// </summary>
        internal override DownloadManagerFileSession<ScheduleDownloadManagerReadJobs, DownloadManagerReadJobResult> CreateFileSession(DownloadManagerJob job)
        {
            if (job is DownloadManagerReadJob read)
                return new DownloadManagerReadFileSession(this, read);

            throw new ArgumentException($"The job in question must be a read job.", nameof(job));
        }

        /// <summary>
        /// Wraps a read session together with the exception passed in as a read result; any other
        /// session type throws ArgumentException naming session.
        /// </summary>
        internal override DownloadManagerReadJobResult CreateJobResult(DownloadManagerFileSession<ScheduleDownloadManagerReadJobs, DownloadManagerReadJobResult> session, Exception ex)
        {
            if (session is DownloadManagerReadFileSession read)
                return new DownloadManagerReadJobResult(read, ex);

            throw new ArgumentException($"The session in question must be a read file session.", nameof(session));
        }
    }
}
