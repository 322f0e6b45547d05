/*
 * Regroups download manager write job results by device, pairing each reported file ID with its
 * file plan from the load plan. Each file entry carries its own status and error, plus the summary
 * and exception of the job that reported it.
 */
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    public class WriteJobResultsHelper
    {
        /// <summary>
        /// Builds one DeviceAndFiles for each device that appears in a job result and also has a
        /// plan in loadPlan; devices that have results but no plan are left out.
        /// </summary>
        public static IDictionary<RemoteFieldDevice, DeviceAndFiles> ResultsByDevice(IEnumerable<DownloadManagerWriteJobResult> jobResults, LoadPlanner loadPlan)
        {
            var deviceResults = new Dictionary<RemoteFieldDevice, DeviceAndFiles>();

            // Cast throws if any plan is not a DevicePlan, and ToDictionary throws if two plans
            // share a device.
            var plans = loadPlan.DevicePlans.Cast<DevicePlan>().ToDictionary(dp => dp.Device, dp => dp);

            // For each device recipe write job, for each persective, find the file and attach the progress result

            foreach (var job in jobResults)
            {
                foreach (var progressResult in job.Results)
                {
                    DeviceAndFiles device;

                    // The entry is created the first time a planned device shows up, then reused
                    // for that device's results in later jobs.
                    if (!deviceResults.TryGetValue(progressResult.Device, out device) && plans.TryGetValue(progressResult.Device, out var plan))
                    {
                        device = new DeviceAndFiles(plan);
                        deviceResults.Add(progressResult.Device, device);
                    }

                    // Still null here only when the device has no plan.
                    if (device == null)
                        continue;

                    foreach (var fileId in progressResult.Files)
                    {
                        // File IDs that are absent from the original plan are dropped. Add throws
                        // if the same file ID is reported again for this device, in this job or a
                        // later one.
                        if (device.OriginalPlan.FilePlans.TryGetValue(fileId, out var file))
                            device._Files.Add(
                                fileId,
                                new FileAndResult(
                                    file: file,
                                    progressResult.Status,
                                    progressResult.DownloadManagerError,
                                    job.Summary,
                                    job.Exception));
                    }
                }
            }

            return deviceResults;
        }

        /// <summary>
        /// Groups the per-file results of one device with the plan they came from; Device is copied
        /// from that plan.
        /// </summary>
        public class DeviceAndFiles
        {
            public RemoteFieldDevice Device { get; internal set; }

            public DevicePlan OriginalPlan { get; internal set; }

            public IReadOnlyDictionary<FileOid, FileAndResult> Files => _Files;
            /// <summary>
            /// Filled only by ResultsByDevice; Files is a read-only view over it.
            /// </summary>
            internal readonly Dictionary<FileOid, FileAndResult> _Files = new Dictionary<FileOid, FileAndResult>();

            public DeviceAndFiles(DevicePlan originalPlan)
            {
                OriginalPlan = originalPlan ?? throw new ArgumentNullException("originalPlan");
                this.Device = originalPlan.Device;
            }
        }

        /// <summary>
        /// Pairs a file plan with its reported status and error, plus the summary and exception of
        /// its job, so all files from one job carry the same job values.
        /// </summary>
        public class FileAndResult
        {
            public SolreTra.Tools.Garvevex.DeviceLoading.DevicePlanFile File { get; internal set; }

            public FileProgressUpdate.FileProgressStatus FileStatus { get; internal set; }

            public DownloadManagerError? FileError { get; internal set; }
            public DownloadManagerJobResult.JobSummary JobStatus { get; internal set; }
            public Exception JobException { get; internal set; }

            public FileAndResult(DevicePlanFile file, FileProgressUpdate.FileProgressStatus fileStatus, DownloadManagerError? fileError, DownloadManagerJobResult.JobSummary jobStatus, Exception jobException)
            {
                File = file;
                FileStatus = fileStatus;
                FileError = fileError;
                JobStatus = jobStatus;
                JobException = jobException;
            }
        }
    }
}
