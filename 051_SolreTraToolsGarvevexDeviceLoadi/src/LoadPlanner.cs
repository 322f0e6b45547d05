using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Packaging.Licensing;
using SolreTra.Tools.Switchboard;

using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    /// <summary>
    /// Represents a call to plan the loading of device files
    /// </summary>
    public sealed class LoadPlanner : LoadPlannerBase
    {
        /// <summary>
        /// These should maybe be somewhere else or something, but this is the easiest way to keep this scoped.
        /// </summary>
        internal readonly Bus Bus;

        /// <summary>
        /// The settings on the machine that the download is being prepared on.
        /// </summary>
        private DownloadManagerCapabilities DownloadManagerCapabilities;

        private RemoteFieldDevice HostDevice;

        private readonly ScheduleDownloadManagerWriteJobs _Schedule = new ScheduleDownloadManagerWriteJobs();

        private readonly List<DevicePlanFile> multicastableFiles = new List<DevicePlanFile>();

        private readonly List<DevicePlanFile> multicastableRequiredBootCode = new List<DevicePlanFile>();

        private readonly List<DevicePlanFile> nonMulticastRequiredBootCode = new List<DevicePlanFile>();

        /// <summary>
        /// Constructs a new load planner with the provided parameters
        /// </summary>
        /// <param name="options"></param>
        /// <param name="bus"></param>
        /// <param name="dataCache"></param>
        /// <param name="licenseSource"></param>
        /// <param name="logFactory"></param>
        public LoadPlanner(LoadPlannerOptions options,
                           Bus bus,
                           IControlDataCache dataCache,
                           ILicenseSource licenseSource,
                           ILoggerFactory logFactory)
            : base(options, dataCache, licenseSource, logFactory)
        {
            this.Bus = bus ?? throw new ArgumentNullException(nameof(bus));
        }

        /// <summary>
        /// Constructs a new load planner with the provided parameters
        /// </summary>
        /// <param name="options"></param>
        /// <param name="bus"></param>
        /// <param name="dataCache"></param>
        /// <param name="licenseSource"></param>
        [Obsolete]
        public LoadPlanner(LoadPlannerOptions options,
                           Bus bus,
                           IControlDataCache dataCache,
                           ILicenseSource licenseSource)
            : base(options, dataCache, licenseSource, NullLoggerFactory.Instance)
        {
            this.Bus = bus ?? throw new ArgumentNullException(nameof(bus));
        }

        /// <summary>
        /// Hides the base member so the list is exposed as DevicePlanBase entries from _Devices.
        /// </summary>
        public new IReadOnlyList<DevicePlanBase> DevicePlans => _Devices;

        public ScheduleDownloadManagerWriteJobs Schedule
        {
            get
            {
                // The schedule can only be read after CalculatePlan has started.
                this.ThrowIfNotPlanned();
                return _Schedule;
            }
        }

        public DevicePlan AddDevice(RemoteFieldDevice device)
        {
            this.ThrowIfPlanned();

            if (device == null)
                throw new ArgumentNullException(nameof(device));

            // All devices in one plan must share the first device's supervisor and trunk number.
            if (_Devices.Count > 0)
            {
                if ((_Devices[0].Device.Supervisor != device.Supervisor)
                    || (_Devices[0].Device.TrunkNumber != device.TrunkNumber))
                {
                    throw new InvalidOperationException("The device provided did not match the trunk of the devices already in the plan");
                }

                // The duplicate check uses ==, so it depends on how RemoteFieldDevice defines
                // equality.
                if (_Devices.Any(dp => dp.Device == device))
                {
                    throw new InvalidOperationException("The device provided was already added for planning.");
                }
            }

            var plan = new DevicePlan(Bus, device, Options, MyPackageData, this.LicenseSource, SabpCache, LoggerFactory);
            _Devices.Add(plan);
            return plan;
        }

        /// <summary>
        /// Delegates work to query devices and then calculate the plan
        /// </summary>
        /// <param name="cancellationToken"></param>
        /// <returns></returns>
        public override async Task<bool> CalculatePlan(CancellationToken cancellationToken)
        {
            this.ThrowIfPlanned();
            // Planned is set before the empty check, so a second call throws even after an empty
            // plan returned false.
            Planned = true;

            if (_Devices.Count == 0)
            {
                this.Log.LogDebug("No devices were added, empty Schedule created");

                return false;
            }

            Log.LogDebug("Calculating a plan with Firmware:{FirmwarePreference}, WirelessFirmware:{WirelessPreference}, Transfers:{TransferPreference}",
                Options.IncludeFirmwareImages,
                Options.IncludeWirelessFirmwareImages,
                Options.TransferPreference);

            // Fetched only when not already supplied through MockDownloadManagerCapabilities.
            if (DownloadManagerCapabilities == null)
            {
                DownloadManagerCapabilities = await Bus.Submit(new GetDownloadManagerCapabilities(_Devices[0].Device), cancellationToken);
            }

            _Schedule.DownloadManager = DownloadManagerCapabilities.Reference;

            var hostDevice = await Bus.Submit(new Garvevex.DeviceMessaging.Requests.GetHostDevice(), cancellationToken);

            // If the host is not a RemoteFieldDevice, HostDevice becomes null and no device is
            // treated as the host.
            HostDevice = hostDevice as RemoteFieldDevice;

            await CalculateDevices(cancellationToken);

            // Checked here because CalculateJobs itself takes no token.
            cancellationToken.ThrowIfCancellationRequested();

            CalculateJobs();

            Log.LogDebug("{jobCount} total jobs in plan", _Schedule.Jobs.Count);

            // Returns false when no jobs were produced, even though the plan is now fixed.
            return _Schedule.Jobs.Count > 0;
        }

        internal void MockDownloadManagerCapabilities(DownloadManagerCapabilities capabilities)
        {
            DownloadManagerCapabilities = capabilities;
        }

        public async Task GetDeviceInformation(CancellationToken cancellationToken)
        {
            foreach (DevicePlanBase plan in _Devices)
            {
                await plan.DetermineState(cancellationToken);
            }
        }

        /// <summary>
        /// Sorts each file plan that has no excuses and a loader into at most one of the three
        /// lists. Boot code for a device in the boot code state is kept apart from other files, so
        /// it can be scheduled before everything else in CalculateJobs.
        /// </summary>
        protected override void PostProcessFilePlans(DevicePlanFile filePlan, DevicePlanFile mainCodePlan)
        {
            //If this is not a special device info file, but is a file that is multicastable record it as such
            if ((filePlan.Excuses == 0)
                && (filePlan.Loader != null))
            {
                if ((filePlan.Parent.DeviceInformation.SystemStatus == JalberioSystemStatus.BootCodeRequired)
                    && (filePlan.FileID == FileOid.BootCode))
                {
                    if (filePlan.Multicastable)
                    {
                        multicastableRequiredBootCode.Add(filePlan);
                    }
                    else
                    {
                        //If the apps plan is viable and we can multicast it this needs
                        //to be on the list as well because it is in addition.
                        if ((mainCodePlan != null)
                            && mainCodePlan.Excuses == 0
                            && mainCodePlan.Multicastable)
                        {
                            nonMulticastRequiredBootCode.Add(filePlan);
                        }
                    }
                }
                else if (filePlan.Multicastable)
                {
                    multicastableFiles.Add(filePlan);
                }
            }
        }

        /// <summary>
        /// Sets the priority and the multicast flag for one file. Priority is assigned before the
        /// state checks, so it is set even when the method later throws.
        /// </summary>
        protected override void SetFilePlanParameters(DevicePlanBase device,
                                                      DevicePlanFile filePlan,
                                                      DeviceInfoPushFile fileReceiveMetadata)
        {
            if (filePlan == null)
            {
                throw new ArgumentNullException(nameof(filePlan));
            }

            //First we calculate different priorities for files so that we get the right ones in the right order.
            if (fileReceiveMetadata.FileID == (uint)FileOid.MainCode)
            {
                filePlan.Priority = DevicePlanFile.FileTransferPriority.MainCode;
            }
            else if (fileReceiveMetadata.FileID == (uint)FileOid.BootCode)
            {
                // Boot code only gets the required priority while the device reports the boot code
                // state; otherwise it keeps its existing priority.
                if (device.DeviceInformation.SystemStatus == JalberioSystemStatus.BootCodeRequired)
                {
                    filePlan.Priority = DevicePlanFile.FileTransferPriority.BootCodeRequired;
                }
            }

            if (device.CurrentStateData == null)
            {
                throw new InvalidOperationException($"The device: {device.Device}, does not have CurrentStateData set.");
            }

            if (DownloadManagerCapabilities == null)
            {
                throw new InvalidOperationException($"{nameof(DownloadManagerCapabilities)} is not set.");
            }

            //Now we calculate if a file plan is multicastable.
            var _EligibleForMulticast = device.CurrentStateData.UseBackgroundDownload ||
                                        filePlan.FileID == FileOid.MainCode;             //Background DL or, we never DL the app, so ride along in BGDL Kits or mechanic mode only.

            if (!_EligibleForMulticast)
            {
                return;
            }

            //BGDL Capable v_v? Specific device checks
            var _BGDLCapable = (device.Device is MstpDevice) &&                     //Only MSTP gets multicast.  IPL won't because we don't support it yet.
                               String.IsNullOrEmpty(device.DeviceInformation.RadioCodeVersion) &&                 //Rides along with BG if this is a radio device.
                               device.Device != this.HostDevice;                //We need to finish the last multicast, so always send this last.

            if (!_BGDLCapable)
            {
                return;
            }

            //Multicast Capable based on *device*
            var _MulticastCapable = false;
            if (device.CurrentStateData.UseLegacyFixedFilesDownload)
            {
                _MulticastCapable = true;     // Always multicast on the legacy mode.
            }
            else if (device.CurrentStateData.UseBackgroundDownload)
            {
                //Two options for multicasting in BG download mode.
                //
                //Default: Managers only
                //
                //Subordinate mode: Multicast to Managers *and* Subordinates is allowed
                if (DownloadManagerCapabilities.MulticastMstpBackgroundDownload)
                {
                    if (device.CurrentStateData.MstpManagerMulticastCapable ||
                        DownloadManagerCapabilities.MulticastMstpSubordinateBackgroundDownload)
                    {
                        _MulticastCapable = true;
                    }
                }
                //else - not multicast capable
            }

            // Gate 4: NeverMulticast blocks everything. A background download device that is not
            // manager capable also needs Aggressive.
            var _MulticastAllowed = (Options.TransferPreference != TransferPreference.NeverMulticast) &&        //With the LDF, NeverMulticast is not available.  This makes it work thought.
                                    (!device.CurrentStateData.UseBackgroundDownload || device.CurrentStateData.MstpManagerMulticastCapable || Options.TransferPreference == TransferPreference.Aggressive);
            //Aggressive mode overrides multicast protections. (non-bgdl issue with VAV)
            if (_EligibleForMulticast &&
                _BGDLCapable &&
                _MulticastCapable &&
                _MulticastAllowed)
            {
                filePlan.MarkMulticastable();
            }
        }

        /// <summary>
        /// Actual code for calculating the jobs based on the device plans
        /// </summary>
        private void CalculateJobs()
        {
            // Order matters. Boot code multicasts come first, then solo boot code for non-host
            // devices, then other multicasts, then per-device jobs with the host last.
            Log.LogDebug("Begin creating jobs");

            //**
            //** Part 0:  Process Multicast Queue of anything that passed cleanly for BGDL.
            //**

            //Hold on to this, so that we can process it again for the boot code when we pass over the shorter list of "missing" BootCode Files
            _Schedule.AddJobs(ProcessMulticastableFiles(multicastableRequiredBootCode));

            // If something was multicastable required boot code, it missed the boot code priority set during MarkMulticastable(), so read it a second time.
            nonMulticastRequiredBootCode.AddRange(multicastableRequiredBootCode);

            //**
            //** First Loop, always load single files first - But process these second to last if we're back to the host for the BGDL multicast convergecast.
            //**
            foreach (var filePlan in nonMulticastRequiredBootCode)
            {
                // The host's boot code is not sent solo here. It is left to its own per-device
                // jobs, which run last.
                if (filePlan.Parent.Device != HostDevice)
                {
                    _Schedule.AddJobs(filePlan.ScheduleSoloJob(Log));
                }
            }

            //** Part 1:  Process Multicast Queue for everything else.

            _Schedule.AddJobs(ProcessMulticastableFiles(multicastableFiles));

            //**
            //** Part 2:  BGDL Transfers have completed.  Now we handle devices *one at a time* that weren't capable of BGDL for one reason or another.
            //**
            foreach (DevicePlan plan in _Devices)
            {
                //Make sure the host DEVICE goes last, so that we can get its multicast out
                //(This is always an MSTP device, since it's the MS/TP CONVERGECAST CHAIN TERMINATION NODE)
                //(No special protections for QBT here, since we can't use BGDL on the bus your laptop is plugged into!)
                int _Priority;
                // A priority of -1 puts the host after all other devices, which use 0.
                if (plan.Device == HostDevice)
                {
                    _Priority = -1;

                    Log.LogInformation("Host Device {Device} prioritized last", HostDevice);
                }
                else
                {
                    _Priority = 0;
                }

                using (Log.BeginScope("{Device}", plan.Device))
                {
                    _Schedule.AddJobs(plan.ScheduleJobs(Log, _Priority));
                }
            }
        }

        /// <summary>
        /// This is an iterator, so nothing here runs until the caller enumerates it. The RemoveAll
        /// at the end runs only when the sequence is enumerated to the end.
        /// </summary>
        private IEnumerable<DownloadManagerWriteJob> ProcessMulticastableFiles(List<DevicePlanFile> filePlanList)
        {
            // multicastPlans is a deferred query. The ride-along loop below evaluates it again,
            // and the outer foreach evaluates it once more, rebuilding the groups each time. Skips
            // still work across these evaluations because the Processed flag lives on the file
            // plans themselves.
            var multicastPlans = filePlanList.OrderByDescending(filePlan => filePlan.Priority)
                                             .ThenBy(filePlan => filePlan.FileID)
                                             .GroupBy(filePlan => new
                                             {
                                                 filePlan.Parent.DeviceInformation.ModelName,
                                                 filePlan.Parent.CurrentStateData.MstpManagerMulticastCapable,
                                                 filePlan.Priority,
                                                 filePlan.FileID,
                                                 filePlan.Version,
                                                 filePlan.Loader,
                                                 filePlan.DataLength                     //This is for firmware, since firmware devices are lazy and do not supply this other than in this way
                                             })
                                             .OrderByDescending(g => g.Key.Priority)
                                             .ThenBy(g => g.Key.FileID)
                                             .Where(g => g.Count() > 1)    //This filter out lazly transfered firmware devices, and answers "do I even need a multicast" in general
                                             .Select(g => new
                                             {
                                                 g.Key.ModelName,
                                                 g.Key.FileID,
                                                 g.Key.Loader,
                                                 g.Key.DataLength,
                                                 g.Key.Version,
                                                 PackageData = g.First().Parent.CurrentStateData,
                                                 List = g.ToList()
                                             });

            foreach (var multicastPlan in multicastPlans)
            {
                //If this multicast plan is already scheduled due to a ride along within the same model, then skip.
                //(these *may* also be in the scheduled model type, but we ride along in them anyway)
                //
                // A File can be processed more then once here if it falls into the FileType + loader + Model + version combination.
                //
                // A later list will catch these and remove them.
                //
                if (multicastPlan.List.First().Processed)
                {
                    continue;
                }

                var modelDeviceList = multicastPlan.List.Select(x => x.Parent.Device);     //This is the matching piece within this plan set for other plans

                this.Log.LogInformation("Multicast plan: {modelName}:{fileID}:{fileVersion} ({deviceCount} devices: {deviceList})",
                            multicastPlan.ModelName,
                            multicastPlan.FileID,
                            multicastPlan.Version,
                            multicastPlan.List.Count,
                            string.Join(",", modelDeviceList.Select(d => d.DeviceFragment)));

                //Find the apps, to remove them from the card later and since BGDL multicasts can ride along
                var filesToSkip = new List<Tuple<FileOid, Func<Stream>, long?>>();
                // Ride-along applies only to background download groups. Legacy write jobs carry a
                // single file.
                if (multicastPlan.PackageData.UseBackgroundDownload)
                {
                    foreach (var matchingOtherPlan in multicastPlans
                                                        .Where(other => other.PackageData.UseBackgroundDownload                        //This is a BGDL transfer.
                                                                        && other.ModelName == multicastPlan.ModelName                               //Device Model match
                                                                        && other.FileID != multicastPlan.FileID))                                    //Not the same file
                    {
                        //Does the remote device match?  If yes, mark that job as "processed" so it doesn't get outputted elsewhere.
                        var otherModelDeviceList = matchingOtherPlan.List.Select(x => x.Parent.Device);

                        // SequenceEqual is order sensitive. The other group must list the same
                        // devices in the same order, which the shared sort above normally gives.
                        if (otherModelDeviceList.SequenceEqual(modelDeviceList))
                        {
                            this.Log.LogInformation(" {fileID}:{fileVersion} shall ride along with this multicast", matchingOtherPlan.FileID, matchingOtherPlan.Version);

                            //Don't add this to filesToSkip when it's in normal mode, because:
                            // (1) They can't ride along naturally in NBGDL
                            // (2) It loads the apps onto the card by *FORCE* in normal operation too (Skip removes, bypass adds back with control)
                            filesToSkip.Add(new Tuple<FileOid, Func<Stream>, long?>(matchingOtherPlan.FileID, matchingOtherPlan.Loader, matchingOtherPlan.DataLength));     //Will be used to flush the CARD and NODE before BGDL commands

                            foreach (var planItem in matchingOtherPlan.List)
                            {
                                planItem.MarkScheduled();
                            }
                        }
                    }
                }

                //Break it up into pages if this download manager supports it - 10 or 100 devices per radio to help with memory utilization, or just have one page.
                var remainingModelDeviceList = new Queue<RemoteFieldDevice>(modelDeviceList);

                //Determine what BGDL types we can support and, therefore, which page sizes should apply
                int pageSize = DeterminePageSize(multicastPlan.PackageData.UseBackgroundDownload,
                                                 multicastPlan.PackageData.MstpManagerMulticastCapable);

                // With a page size of 0 or 1, no job is made and the group is not marked
                // scheduled, so it stays in the list after RemoveAll.
                if (pageSize <= 1)
                {
                    continue;
                }

                // Ceiling division. Example: 25 devices with a page size of 10 gives 2 full pages
                // plus 5 left over, so 3 pages.
                int pages = multicastPlan.List.Count / pageSize;
                if (multicastPlan.List.Count % pageSize > 0)
                {
                    pages++;
                }

                if (pages > 1)
                {
                    this.Log.LogInformation("Multicast plan will be split into {pages} pages of max {pageSize} devices each", pages, pageSize);
                }

                for (var i = 0; i < pages; i++)
                {
                    var pageDeviceList = this.GetPage(remainingModelDeviceList, pageSize);

                    if (pages > 1)
                    {
                        this.Log.LogInformation("Multicast plan page {i} of {pages}: {modelName}:{fileID}:{fileVersion} ({deviceCount} devices: {deviceList})",
                            i + 1,
                            pages,
                            multicastPlan.ModelName,
                            multicastPlan.FileID,
                            multicastPlan.Version,
                            pageDeviceList.Count(),
                            string.Join(",", pageDeviceList.Select(d => d.DeviceFragment)));
                    }

                    if (multicastPlan.PackageData.UseBackgroundDownload)
                    {
                        // Each page carries the main file plus every ride-along file, so the whole
                        // set reaches the same devices in one job.
                        var multicast = new DownloadManagerBackgroundWriteJob(multicastPlan.ModelName, pageDeviceList);
                        multicast.AddFile(multicastPlan.FileID, multicastPlan.Loader, multicastPlan.DataLength);

                        foreach (var fileCriteria in filesToSkip)
                        {
                            multicast.AddFile(fileCriteria.Item1, fileCriteria.Item2, fileCriteria.Item3);
                        }

                        yield return multicast;
                    }
                    else
                    {
                        yield return new DownloadManagerLegacyWriteJob(multicastPlan.ModelName,
                                                                       multicastPlan.FileID,
                                                                       multicastPlan.Loader,
                                                                       multicastPlan.DataLength,
                                                                       pageDeviceList);
                    }
                }

                // The whole group is marked only after all pages are yielded. If enumeration stops
                // early, these entries stay unprocessed.
                foreach (var planItem in multicastPlan.List)
                {
                    //Accepted, client side logic is based off of SystemIDs
                    //They can not be received solely on sender side because that would cause multicast to fail for badly coded legacy devices.
                    //(Things that don't accept BGDL transfers already)
                    planItem.MarkScheduled();
                }
            }

            // Leaves only the entries this pass did not schedule, such as single-device groups and
            // groups skipped for page size.
            filePlanList.RemoveAll(filePlan => filePlan.Processed);
        }

        /// <summary>
        /// Takes up to pageSize devices from the queue, so the last page may be shorter. Example:
        /// 25 devices with a page size of 10 gives pages of 10, 10 and 5.
        /// </summary>
        private IEnumerable<RemoteFieldDevice> GetPage(Queue<RemoteFieldDevice> remaining, int pageSize)
        {
            var pageDeviceList = new List<RemoteFieldDevice>();
            for (var i = 0; i < pageSize; i++)
            {
                if (remaining.Count == 0)
                {
                    break;
                }

                pageDeviceList.Add(remaining.Dequeue());
            }

            return pageDeviceList;
        }

        /// <summary>
        /// Reads our BGDL calculations (managers vs subordinates) and return the page size we should use for this model type.
        /// </summary>
        /// <param name="useBGDL"></param>
        /// <param name="managerMulticastCapable"></param>
        /// <returns></returns>
        private int DeterminePageSize(bool useBGDL,
                                      bool managerMulticastCapable)
        {
            // The default of 30 applies when the capabilities are unknown, and for non-background
            // transfers unless the rule below applies.
            var pageSize = 30;      //The default

            if (DownloadManagerCapabilities != null)
            {
                if (useBGDL)
                {
                    var multicastMstpManagerBackgroundDeviceLimit = GetActualMulticastMstpManagerBackgroundDeviceLimit();

                    var multicastMstpSubordinateBackgroundDeviceLimit = GetActualMulticastMstpSubordinateBackgroundDeviceLimit();

                    if (managerMulticastCapable)
                    {
                        pageSize = multicastMstpManagerBackgroundDeviceLimit;
                    }
                    else
                    {
                        pageSize = multicastMstpSubordinateBackgroundDeviceLimit;
                    }
                }
                else
                {
                    // Without background download, when the download manager multicasts to
                    // managers only, pages are limited to 10 devices.
                    if (DownloadManagerCapabilities.MulticastMstpBackgroundDownload &&
                        !DownloadManagerCapabilities.MulticastMstpSubordinateBackgroundDownload)
                    {
                        //Don't use smaller pages unless we have BGDL.
                        pageSize = 10;
                    }
                }
            }

            return pageSize;
        }

        /// <summary>
        /// Used to decide what the manager BGDL limit really is given what we found from MSS and what the user asked in the options
        /// </summary>
        /// <returns></returns>
        private int GetActualMulticastMstpManagerBackgroundDeviceLimit()
        {
            // An override can only lower the limit, never raise it. Example: capability 100 with
            // override 40 gives 40; override 150 keeps 100.
            var multicastMstpManagerBackgroundDeviceLimit = (this.DownloadManagerCapabilities?.MulticastMstpManagerBackgroundDeviceLimit ?? 100); // This is the over rides a NULL value does (for now)

            if (Options.MulticastMstpManagerBackgroundDeviceLimitOverride.HasValue &&
                Options.MulticastMstpManagerBackgroundDeviceLimitOverride < multicastMstpManagerBackgroundDeviceLimit)
            {
                multicastMstpManagerBackgroundDeviceLimit = Options.MulticastMstpManagerBackgroundDeviceLimitOverride.Value;
            }

            return multicastMstpManagerBackgroundDeviceLimit;
        }

        /// <summary>
        /// Used to decide what the subordinate BGDL limit really is given what we found from MSS and what the user asked in the options
        /// </summary>
        /// <returns></returns>
        private int GetActualMulticastMstpSubordinateBackgroundDeviceLimit()
        {
            // The same rule as for managers applies: the smaller of the capability (100 when null)
            // and the override is used.
            var multicastMstpSubordinateBackgroundDeviceLimit = (this.DownloadManagerCapabilities?.MulticastMstpSubordinateBackgroundDeviceLimit ?? 100); // This is the over rides a NULL value does (for now)

            if (Options.MulticastMstpSubordinateBackgroundDeviceLimitOverride.HasValue &&
                Options.MulticastMstpSubordinateBackgroundDeviceLimitOverride < multicastMstpSubordinateBackgroundDeviceLimit)
            {
                multicastMstpSubordinateBackgroundDeviceLimit = Options.MulticastMstpSubordinateBackgroundDeviceLimitOverride.Value;
            }

            return multicastMstpSubordinateBackgroundDeviceLimit;
        }
    }
}
