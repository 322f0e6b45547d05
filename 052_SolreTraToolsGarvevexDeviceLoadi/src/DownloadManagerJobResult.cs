using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Extensions;
using System.Text;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    /// <summary>
    /// Represents the final result of a <see cref="DownloadManagerJob"></see>
    /// </summary>
    public abstract class DownloadManagerJobResult : IEquatable<DownloadManagerJobResult>
    {
        /// <summary>
        /// Cleans up the session used to execute a <see cref="DownloadManagerJob"></see> and formats the data into a <see cref="DownloadManagerJobResult"></see> object.
        /// </summary>
        /// <param name="session"></param>
        /// <param name="exception"></param>
        internal DownloadManagerJobResult(ISession session, Exception exception)
        {
            // Reads the session's job and latest device updates, so a null session throws
            // NullReferenceException here.
            Job = session.Job;

            Results = session.LastDeviceUpdates.Values;

            // An exception takes precedence. Summary becomes Failed whatever the device statuses
            // are, and Results are not examined.
            if (exception == null)
            {
                // Complete is tested first, so an empty Results gives Complete, because All is
                // true when there are no elements.
                if (Results.All(x => x.Status == FileProgressUpdate.FileProgressStatus.Complete))
                {
                    Summary = JobSummary.Complete;
                }
                else if (Results.All(x => x.Status == FileProgressUpdate.FileProgressStatus.Skipped))
                {
                    // Reached only when every update is Skipped and at least one is not Complete.
                    Summary = JobSummary.Skipped;
                }
                else
                {
                    // Any mix ends here, such as one Complete and one Skipped device, or any None,
                    // InProgress, Verification or Error status.
                    Summary = JobSummary.Incomplete;
                }
            }
            else
            {
                Exception = exception;
                Summary = JobSummary.Failed;
            }
        }

        /// <summary>
        /// Describes the outcome of a <see cref="DownloadManagerJob"></see>
        /// </summary>
        public enum JobSummary
        {
            /// <summary>
            /// The job failed
            /// </summary>
            Failed,
            /// <summary>
            /// The job was skipped. This can only occur if all devices indicated they were skippable, or if there is a mix of skippable servers and devices with no download files.
            /// </summary>
            Skipped,
            /// <summary>
            /// The job did not complete successfully or skip.
            /// </summary>
            Incomplete,
            /// <summary>
            /// The job completed successfully.
            /// </summary>
            Complete,
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DownloadManagerJobResult"></see> class.
        /// </summary>
        /// <param name="job"></param>
        /// <param name="summary"></param>
        /// <param name="results"></param>
        /// <param name="exception"></param>
        public DownloadManagerJobResult(DownloadManagerJob job, JobSummary summary, IEnumerable<FileProgressUpdate> results, Exception exception = null)
        {
            Job = job;
            Results = results;
            Summary = summary;
            Exception = exception;
        }

        /// <summary>
        /// Gets the job that gave this result.
        /// </summary>
        public DownloadManagerJob Job { get; }

        /// <summary>
        /// Gets the set of results from all devices in the job.
        /// </summary>
        public IEnumerable<FileProgressUpdate> Results { get; }

        /// <summary>
        /// Gets the summary of this job.
        /// </summary>
        public JobSummary Summary { get; private set; }

        /// <summary>
        /// Gets the exception raised during the job.
        /// </summary>
        public Exception Exception { get; }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            return Equals(obj as DownloadManagerJobResult);
        }

        /// <inheritdoc />
        public bool Equals(DownloadManagerJobResult other)
        {
            // Results are compared in order, so the same updates in a different order are not
            // equal.
            return other != null &&
                   EqualityComparer<DownloadManagerJob>.Default.Equals(Job, other.Job) &&
                   Results.SequenceEqual(other.Results) &&
                   Summary == other.Summary &&
                   EqualityComparer<Exception>.Default.Equals(Exception, other.Exception);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            int hashCode = 1612118274;
            // The multiplications can overflow. The default unchecked arithmetic lets them wrap
            // instead of throwing.
            hashCode = hashCode * -1521134295 + EqualityComparer<DownloadManagerJob>.Default.GetHashCode(Job);
            hashCode = hashCode * -1521134295 + Results.GetEnumerableHashCode(EqualityComparer<FileProgressUpdate>.Default);
            hashCode = hashCode * -1521134295 + Summary.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<Exception>.Default.GetHashCode(Exception);
            return hashCode;
        }

        /// <inheritdoc />
        public override string ToString()
        {
            var sb = new StringBuilder("JobResult:(");
            // Job must not be null here. Only the job's hash code is printed, not its text.
            sb.Append(string.Format("{0},{1},[", Job.GetHashCode(), Summary));
            var count = 0;
            foreach (var item in Results)
            {
                // Puts a separator before every item except the first.
                if (count++ > 0)
                {
                    sb.Append(", ");
                }
                sb.Append(item);
            }

            sb.Append("],");
            // A null Exception formats as an empty string, for example JobResult:(42,Complete,[a,
            // b],).
            sb.Append(string.Format("{0}", Exception));
            sb.Append(")");

            return sb.ToString();
        }
    }
}
