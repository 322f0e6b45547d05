/*
 * Shared core of a device load planner: it holds the device plans, options, package data cache,
 * license source and logging, and runs the plan calculation for each device. A derived planner
 * adds devices and implements CalculatePlan; OfflineLoadPlanner's version sets Planned and then
 * calls CalculateDevices. For each device, CheckDevicePlanExcuses reads device state and runs the
 * common and target-state checks. File plans are then finalized from pushed files and examined,
 * and two virtual hooks let derived planners adjust them. Problems are recorded on the device plan
 * as PlanExcuseType flags rather than thrown, except for cancellation.
 */
using SolreTra.Tools.Garvevex.DeviceLoading.SABusProvisioning;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Licensing;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    public abstract class LoadPlannerBase
    {
        #region Fields...

        /// <summary>
        /// One cache per planner; OfflineLoadPlanner hands it to every device plan it creates, so
        /// devices with the same model and resources share one loader.
        /// </summary>
        internal readonly SABusProvisioningCache SabpCache = new SABusProvisioningCache();

        protected readonly SolreTra.Tools.Garvevex.Modeling.Control.IControlDataCache MyPackageData;

        /// <summary>
        /// Never null after construction, because it falls back to NullLoggerFactory; it is passed
        /// on to each device plan.
        /// </summary>
        protected Microsoft.Extensions.Logging.ILoggerFactory LoggerFactory;
        /// <summary>
        /// Set by CalculatePlan in derived planners; ThrowIfPlanned and ThrowIfNotPlanned use it to
        /// allow only one calculation and to refuse new devices afterwards.
        /// </summary>
        protected bool Planned;

        /// <summary>
        /// Devices are calculated in the order they were added.
        /// </summary>
        protected readonly List<DevicePlanBase> _Devices = new List<DevicePlanBase>();
        protected readonly SolreTra.Tools.Packaging.Licensing.ILicenseSource LicenseSource;
        #endregion Fields...

        protected LoadPlannerBase(LoadPlannerOptions options, SolreTra.Tools.Garvevex.Modeling.Control.IControlDataCache dataCache, SolreTra.Tools.Packaging.Licensing.ILicenseSource licenseSource, ILoggerFactory logFactory)
        {
            Options = options ?? throw new ArgumentNullException("options");
            MyPackageData = dataCache ?? throw new ArgumentNullException("dataCache");
            LicenseSource = licenseSource ?? throw new ArgumentNullException("licenseSource");
            // Log falls back to the no-op logger so logging calls never need a null check.
            if (logFactory != null)
                Log = logFactory.CreateLogger<LoadPlannerBase>();
            else
                Log = NullLogger.Instance;

            LoggerFactory = logFactory ?? NullLoggerFactory.Instance;
        }

        protected void ThrowIfPlanned()
        {
            if (Planned)
                throw new InvalidOperationException("The plan was already created");
        }

        protected void ThrowIfNotPlanned()
        {
            if (!Planned)
                throw new InvalidOperationException("Call CalculatePlan before accessing this property");
        }

        #region Properties...

        public abstract Task<bool> CalculatePlan(CancellationToken cancellationToken);

        public LoadPlannerOptions Options { get; }

        #endregion Properties...

        /// <summary>
        /// Runs the per-device pipeline: excuse checks, then a first pass that builds file plans
        /// from pushed files, then a second pass over all file plans. A failure on one device is
        /// recorded on that device and the loop moves on. Cancellation instead fails the current
        /// device and rethrows, so later devices are not processed.
        /// </summary>
        protected async Task CalculateDevices(CancellationToken cancellationToken)
        {
            foreach (DevicePlanBase device in _Devices)
            {
                cancellationToken.ThrowIfCancellationRequested();

                using (Log.BeginScope("{Device}", device.Device))
                {
                    try
                    {
                        // False means the device was already failed during the checks, so no file
                        // plans are built for it.
                        if (!(await CheckDevicePlanExcuses(device, cancellationToken)))
                            continue;

                        // The first pass dereferences PushFiles; throwing here lands in the
                        // general handler below, which fails only this device.
                        if (device.CurrentStateData == null)
                            throw new System.IO.InvalidDataException("Current state data is not set in the LoadPlannerBase");

                        // Determine the plans for existing pushed files (first pass)
                        DevicePlanFile mainCode = null;
                        foreach (KeyValuePair<uint, SolreTra.Tools.Garvevex.Modeling.Control.DeviceInfoPushFile> kvpPushFile in device.CurrentStateData.PushFiles)
                        {
                            cancellationToken.ThrowIfCancellationRequested();

                            SolreTra.Tools.Garvevex.Modeling.Control.DeviceInfoPushFile fileReceiveMetadata = kvpPushFile.Value;

                            DevicePlanFile filePlan = device.FinalizeFilePlan((FileOid)fileReceiveMetadata.FileID, fileReceiveMetadata);
                            // The push file with ID 2 becomes mainCode, which the second pass
                            // hands to every PostProcessFilePlans call; it stays null if no such
                            // file is pushed.
                            if (fileReceiveMetadata.FileID == 2u)
                                mainCode = filePlan;

                            SetFilePlanParameters(device, filePlan, fileReceiveMetadata);
                        }

                        // Examine the plans for all plan files (second pass)
                        foreach (DevicePlanFile filePlan in device.FilePlans.Values)
                        {
                            cancellationToken.ThrowIfCancellationRequested();

                            // A required file with any excuse fails the whole device. Example: a
                            // required file excused with NotNecessary (256) fails the device with
                            // RequiredFileFailed | NotNecessary = 8192 + 256 = 8448. The break
                            // skips post-processing of the remaining files.
                            if (filePlan.Required && filePlan.Excuses != PlanExcuseType.None)
                            {
                                Log.LogInformation("A required file ({RequiredFile}) has a failure. Failing plans for this device.", filePlan.FileID);
                                device.Fail(PlanExcuseType.RequiredFileFailed | filePlan.Excuses);
                                break;
                            }

                            PostProcessFilePlans(filePlan, mainCode);
                        }
                    }
                    catch (OperationCanceledException ex)
                    {
                        Log.LogInformation(ex, "Cancellation requested within: CalculateDevices");
                        device.Fail(ex);
                        // Rethrowing ends the device loop so the caller sees the cancellation.
                        throw;
                    }
                    catch (Exception ex)
                    {
                        // Any other exception fails only this device, and the loop continues with
                        // the next one.
                        Log.LogError(ex, "Unexpected exception when calculating plan for {device}", device.Device);
                        device.Fail(ex);
                    }
                }
            }
        }

        /// <summary>
        /// Checks for faults from current device state, will fail the device 
        /// if problems are encountered that cannot be recovered from.
        /// </summary>
        protected bool CheckCommonDeviceFailures(DevicePlanBase device, ControllerInformation controllerInformation)
        {
            // Null is answered with false, and no excuse is recorded here.
            if (controllerInformation == null)
                return false;

            // This check and the model check record a failure but do not return, so later checks
            // still run and can add their own excuses. The method can therefore return true for a
            // device that has already failed.
            if (device.DeviceInformation.SystemStatus == JalberioSystemStatus.DownloadInProgress)
            {
                Log.LogInformation($"Device is not ready to receive a download, current System Status is {device.DeviceInformation.SystemStatus}");
                device.Fail(PlanExcuseType.DeviceNotReady);
            }

            // Require exact model match
            if (device.ExpectedModelName != null && (device.ExpectedModelName != controllerInformation.ModelName))
            {
                Log.LogInformation("Expected model name was {expectedModelName} but online name was {onlineModelName}", device.ExpectedModelName, controllerInformation.ModelName);
                device.Fail(PlanExcuseType.ModelNameMismatch);
            }

            // Only this check and the next return false, which tells CalculateDevices to stop work
            // on the device.
            if (device.CurrentStateData == null)
            {
                Log.LogInformation("Could not understand device current state due to missing package data");
                device.Fail(PlanExcuseType.NoPackageForCurrentDeviceVersion);
                return false; // This check pretty much means nothing can be done
            }

            if (device.CurrentStateData.IncompleteDownloadInformation)
            {
                Log.LogInformation("Could not understand device download capabilities due to outdated package data (current state)");
                device.Fail(PlanExcuseType.InvalidPackageData);
                return false; // This check pretty much means nothing can be done
            }

            return true;
        }

        /// <summary>
        /// Fails the device when target package data is missing, incomplete, or not licensed for
        /// download. It stops early only when the data is missing; otherwise automatic files are
        /// calculated even after a failure here.
        /// </summary>
        protected async Task CheckTargetState(DevicePlanBase device, CancellationToken cancellationToken)
        {
            if (device.TargetStateData == null)
            {
                Log.LogInformation("Could not understand device target state due to missing package data");
                device.Fail(PlanExcuseType.NoPackageForTargetDeviceVersion);
                return;
            }

            if (device.TargetStateData.IncompleteDownloadInformation)
            {
                Log.LogInformation("Could not understand device download capabilities due to outdated package data (target state)");
                device.Fail(PlanExcuseType.InvalidPackageData);
            }

            // Any license state other than Licensed fails the device with LicenseRequirementMiss.
            var level = device.TargetStateData.CheckCapability(capabilityName: "download", licenseSource: LicenseSource).Result;
            if (level != LicenseState.Licensed)
                device.Fail(PlanExcuseType.LicenseRequirementMiss);

            await device.CalculateAutomaticFiles(cancellationToken);
        }

        /// <summary>
        /// Overriden in the online device plan to count online device memory configurations
        /// </summary>
        protected virtual void SetFilePlanParameters(DevicePlanBase device, DevicePlanFile filePlan, SolreTra.Tools.Garvevex.Modeling.Control.DeviceInfoPushFile fileReceiveMetadata)
        {

        }

        /// <summary>
        /// Overridden in the online device plan to run the queue order algorithm
        /// </summary>
        protected virtual void PostProcessFilePlans(DevicePlanFile filePlan, DevicePlanFile mainCodePlan)
        { }

        /// <summary>
        /// Returns true even if the target-state checks failed the device; only a read error or a
        /// false result from the common checks skips the file passes.
        /// </summary>
        protected async Task<bool> CheckDevicePlanExcuses(DevicePlanBase device, CancellationToken cancellationToken)
        {
            var info = await device.DetermineState(cancellationToken);
            // A null info, a missing model name or version, or a NonOperational status counts as a
            // read error.
            if (info?.ModelName == null || info.AcsVersion == null || info.SystemStatus == JalberioSystemStatus.NonOperational)
            {
                device.Fail(PlanExcuseType.DeviceReadError);
                return false;
            }

            if (!CheckCommonDeviceFailures(device, info))
                return false;

            await CheckTargetState(device, cancellationToken);
            return true;
        }

        /// <summary>
        /// Assigned once in the constructor; derived types may replace it through the protected
        /// setter.
        /// </summary>
        protected ILogger Log { get; set; }
    }
}
