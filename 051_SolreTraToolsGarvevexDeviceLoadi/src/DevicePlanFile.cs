/*
 * Holds one file's load settings within a device plan and turns them into at most one
 * download-manager write job. ScheduleSoloJob checks the parent plan for a model name and this
 * file for a Loader, then drops the file if any excuse flag is set. Otherwise it yields a
 * background or legacy job based on the parent's current state. CalculateFileSizeCompatibility can
 * add an excuse before scheduling, and MarkScheduled also marks the parent plan.
 */
using System;
using System.Collections.Generic;
using System.IO;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.Modeling.Control;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    public class DevicePlanFile
    {
        internal DevicePlanFile(DevicePlanBase plan)
        {
            Parent = plan;
        }

        //Configured
        public FileOid FileID { get; internal set; }
        public Version Version { get; internal set; }
        public Func<Stream> Loader { get; internal set; }
        public long? DataLength { get; internal set; }
        public PlanExcuseType Excuses { get; internal set; }
        public FileTransferPriority Priority { get; internal set; }

        //Device
        [Obsolete]
        public DevicePlanBase Parent { get; }
        public bool Scheduled { get; private set;}
        internal bool Multicastable { get; private set; }
        internal bool Processed { get; private set; }

        internal bool Required { get; set; }

        /// <summary>
        /// As an iterator, nothing here runs until the caller enumerates, and once Processed is
        /// set, later enumerations yield nothing, so a file produces one job at most.
        /// </summary>
        internal IEnumerable<DownloadManagerWriteJob> ScheduleSoloJob(ILogger log)
        {
            if (Processed)
            {
                yield break;
            }
            using (log.BeginScope("{Device}", Parent.Device))
            {
                // Returning here leaves Processed false, so a later call can try again once the
                // model name and loader are present.
                if (Parent.DeviceInformation.ModelName == null || Loader == null)
                {
                    log.LogWarning("Cannot create a job due to missing information");
                    yield break;
                }
                Processed = true;

                if (Excuses != PlanExcuseType.None)
                {
                    log.LogInformation("Skipped {fileID} due to {Excuses}", FileID, Excuses);
                    yield break;
                }

                if (Parent.CurrentStateData.UseBackgroundDownload)
                {
                    var backgroundQueueJob = new DownloadManagerBackgroundWriteJob(Parent.DeviceInformation.ModelName, Parent.Device, Array.Empty<(FileOid, Func<Stream>)>());
                    backgroundQueueJob.AddFile(FileID, Loader, DataLength);
                    log.LogInformation("BGDL Job with {fileID}", FileID);
                    yield return backgroundQueueJob;
                }
                else
                {
                    var job = new DownloadManagerLegacyWriteJob(Parent.DeviceInformation.ModelName, FileID,
                        Loader, DataLength, Parent.Device);
                    log.LogInformation("Legacy {loadType} Job", job.LoadType);
                    yield return job;
                }

                // This runs only when the caller asks for another element after the yielded job,
                // so a consumer that stops after taking the job, for example with First, never
                // marks the file or parent as scheduled.
                MarkScheduled();
            }
        }
        internal void MarkScheduled()
        {
            Processed = true;
            Scheduled = true;
            Parent.MarkScheduled();
        }

        internal void MarkMulticastable()
        {
            Multicastable = true;
        }

        internal void CalculateFileSizeCompatibility(DeviceInfoPushFile receiveMetadata)
        {
            // The flag is added only when both values are known: a DataLength of 2048 with a limit
            // of 1024 sets IncompatibleFileSize, while a null on either side leaves Excuses
            // unchanged.
            if (receiveMetadata.FileSizeLimit.HasValue && DataLength.HasValue && DataLength.Value > receiveMetadata.FileSizeLimit.Value)
            {
                Excuses = Excuses | PlanExcuseType.IncompatibleFileSize;
            }
        }

        public enum FileTransferPriority
        {
            Normal,
            MainCode,
            BootCodeRequired
        }
    }
}
