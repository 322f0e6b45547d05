using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    /// <summary>
    /// Represents the final result of a <see cref="DownloadManagerWriteJob"></see>
    /// </summary>
    public class DownloadManagerWriteJobResult : DownloadManagerJobResult, IEquatable<DownloadManagerWriteJobResult>
    {
        /// <summary>
        /// Cleans up the session used to execute a <see cref="DownloadManagerWriteJob"></see> and formats the data into a <see cref="DownloadManagerWriteJobResult"></see> object.
        /// </summary>
        /// <param name="session"></param>
        /// <param name="exception"></param>
        internal DownloadManagerWriteJobResult(DownloadManagerWriteFileSession session, Exception exception)
            : base(session, exception)
        {
            // Sets the write-typed Job, which hides the base one. The base constructor has already
            // filled the base Job, so code holding a base reference still sees a job.
            Job = session.Job;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DownloadManagerWriteJobResult"></see> class.
        /// </summary>
        /// <param name="job"></param>
        /// <param name="summary"></param>
        /// <param name="results"></param>
        /// <param name="exception"></param>
        public DownloadManagerWriteJobResult(DownloadManagerWriteJob job, JobSummary summary, IEnumerable<FileProgressUpdate> results, Exception exception = null)
            : base(job, summary, results, exception)
        {
            // Both properties get the same job: the base one through the base constructor and this
            // one here.
            Job = job;
        }

        /// <summary>
        /// Gets the job that gave this result.
        /// </summary>
        public new DownloadManagerWriteJob Job { get; }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            // Only another write result can be equal. A read result holding the same data gives
            // false.
            return Equals(obj as DownloadManagerWriteJobResult);
        }

        /// <inheritdoc />
        public bool Equals(DownloadManagerWriteJobResult other)
        {
            // Compares the write-typed Job. Results, Summary and Exception are compared as in the
            // base class, with Results in order.
            return other != null &&
                   EqualityComparer<DownloadManagerWriteJob>.Default.Equals(Job, other.Job) &&
                   Results.SequenceEqual(other.Results) &&
                   Summary == other.Summary &&
                   EqualityComparer<Exception>.Default.Equals(Exception, other.Exception);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            int hashCode = 1612118274;
            hashCode = hashCode * -1521134295 + EqualityComparer<DownloadManagerWriteJob>.Default.GetHashCode(Job);
            hashCode = hashCode * -1521134295 + Results.GetEnumerableHashCode(EqualityComparer<FileProgressUpdate>.Default);
            hashCode = hashCode * -1521134295 + Summary.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<Exception>.Default.GetHashCode(Exception);
            return hashCode;
        }
    }
}
