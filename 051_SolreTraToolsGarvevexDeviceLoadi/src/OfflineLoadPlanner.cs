/*
 * Plans loads for devices without reading them online. AddDevice creates one OfflineDevicePlan per
 * device, and all devices must be on the same supervisor and trunk. CalculatePlan then runs the
 * shared per-device calculation once. After that no more devices can be added, a second
 * calculation throws, and results are read from DevicePlans.
 */
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Packaging.Licensing;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    public class OfflineLoadPlanner : LoadPlannerBase
    {
        public OfflineLoadPlanner(LoadPlannerOptions options, SolreTra.Tools.Garvevex.Modeling.Control.IControlDataCache dataCache, ILicenseSource licenseSource, ILoggerFactory logFactory)
            : base(options, dataCache, licenseSource, logFactory)
        {
            Plans = new List<OfflineDevicePlan>();
        }

        public OfflineDevicePlan AddDevice(RemoteFieldDevice device, string modelName)
        {
            ThrowIfPlanned();

            if (device == null)
                throw new ArgumentNullException("device");
            if (string.IsNullOrWhiteSpace(modelName))
                throw new ArgumentNullException("modelName");

            if (_Devices.Count > 0)
            {
                // Every device must share the first device's Supervisor and TrunkNumber; a
                // mismatch throws and the device is not added.
                if (_Devices[0].Device.Supervisor != device.Supervisor || _Devices[0].Device.TrunkNumber != device.TrunkNumber)
                    throw new InvalidOperationException("The device provided did not match the trunk of the devices already in the plan");
            }

            // The new plan shares the planner's provisioning cache and logger factory.
            var plan = new OfflineDevicePlan(device, modelName, Options, MyPackageData, LicenseSource, SabpCache, LoggerFactory);
            _Devices.Add(plan);

            return plan;
        }

        public override async Task<bool> CalculatePlan(CancellationToken cancellationToken)
        {
            ThrowIfPlanned();
            // Set before any work, so even an empty or failed calculation counts as the one
            // allowed call.
            Planned = true;

            if (_Devices.Count == 0)
            {
                Log.LogDebug("No devices were added, empty Schedule created");
                return false;
            }

            Log.LogDebug("Calculating a plan with Firmware:{FirmwarePreference}, WirelessFirmware:{WirelessPreference}, Transfers:{TransferPreference}",
                Options.IncludeFirmwareImages, Options.IncludeWirelessFirmwareImages, Options.TransferPreference);

            await this.CalculateDevices(cancellationToken: cancellationToken);
            // Returns false here as well as for an empty plan; outcomes are recorded on each
            // device plan.
            return false;
        }

        public IReadOnlyList<OfflineDevicePlan> Plans { get; }

        /// <summary>
        /// Exposes the live device list, in the order devices were added.
        /// </summary>
        public IReadOnlyList<DevicePlanBase> DevicePlans => _Devices;
    }
}
