using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    /// <summary>
    /// Represents the final result of a <see cref="DownloadManagerReadJob"></see>
    /// </summary>
    public class DownloadManagerReadJobResult : DownloadManagerJobResult, IEquatable<DownloadManagerReadJobResult>
    {
        /// <summary>
        /// Cleans up the session used to execute a <see cref="DownloadManagerReadJob"></see> and formats the data into a <see cref="DownloadManagerReadJobResult"></see> object.
        /// </summary>
        /// <param name="session"></param>
        /// <param name="exception"></param>
        internal DownloadManagerReadJobResult(DownloadManagerReadFileSession session, Exception exception)
            : base(session, exception)
        {
            // Sets the read-typed Job, which hides the base one. The base constructor has already
            // filled the base Job, so code holding a base reference still sees a job.
            Job = session.Job;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DownloadManagerReadJobResult"></see> class.
        /// </summary>
        /// <param name="job"></param>
        /// <param name="summary"></param>
        /// <param name="results"></param>
        /// <param name="exception"></param>
        public DownloadManagerReadJobResult(DownloadManagerReadJob job, JobSummary summary, IEnumerable<FileProgressUpdate> results, Exception exception = null)
            : base(job, summary, results, exception)
        {
            // Both properties get the same job: the base one through the base constructor and this
            // one here.
            Job = job;
        }

        /// <summary>
        /// Gets the job that gave this result.
        /// </summary>
        public new DownloadManagerReadJob Job { get; }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            // Only another read result can be equal. A write result holding the same data gives
            // false.
            return Equals(obj as DownloadManagerReadJobResult);
        }

        /// <inheritdoc />
        public bool Equals(DownloadManagerReadJobResult other)
        {
            // Compares the read-typed Job. Results, Summary and Exception are compared as in the
            // base class, with Results in order.
            return other != null &&
                   EqualityComparer<DownloadManagerReadJob>.Default.Equals(Job, other.Job) &&
                   Results.SequenceEqual(other.Results) &&
                   Summary == other.Summary &&
                   EqualityComparer<Exception>.Default.Equals(Exception, other.Exception);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            int hashCode = 1612118274;
            hashCode = hashCode * -1521134295 + EqualityComparer<DownloadManagerReadJob>.Default.GetHashCode(Job);
            hashCode = hashCode * -1521134295 + Results.GetEnumerableHashCode(EqualityComparer<FileProgressUpdate>.Default);
            hashCode = hashCode * -1521134295 + Summary.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<Exception>.Default.GetHashCode(Exception);
            return hashCode;
        }
    }
}
