using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Packaging.Licensing;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;
using System.Threading;
using System.Threading.Tasks;

[assembly: CLSCompliant(false)]
namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    /// <summary>
    /// Plans device exports across multiple devices for multiple file types, and then performs the exports more efficiently than each per device sequential 
    /// export might. <see cref="DeviceArchivePlan"/>s are planned for as many devices as is desired. Once the planning is complete, all reads are 
    /// executed together and files returned in their appropriate callback functions. Every <see cref="DeviceArchivePlan"/>s instance of the provided 
    /// device will have their callbacks performed together allowing for assembly of CAF or similar activities at a specific point. Please refer to 
    /// <see cref="DeviceArchivePlan"/> for further usage details.
    /// </summary>
    public class ArchivePlanner
    {
        #region members

        /// <summary>
        /// All added devices share one supervisor and trunk, so a single download manager found
        /// from the first device serves every plan.
        /// </summary>
        private readonly Bus Bus;
        private readonly IControlDataCache MyPackageData;
        private ILogger Log { get; set; }
        private ILoggerFactory LoggerFactory;

        private readonly ILicenseSource LicenseSource;

        /// <summary>
        /// Order of addition is kept; the first entry fixes the trunk every later device must match
        /// and supplies the device used to find the download manager.
        /// </summary>
        private readonly List<DeviceArchivePlan> _Devices = new List<DeviceArchivePlan>();

        #endregion

        #region constructors

        /// <summary>
        /// Constructs a new archive planner using the supplied <see cref="Bus"/>.
        /// </summary>
        /// <param name="bus"></param>
        /// <param name="dataCache">The control data cache for getting device information</param>
        /// <param name="licenseSource">The source for license information when validating device capabilities.</param>
        /// <param name="logFactory">An optional log factory.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public ArchivePlanner(Bus bus, IControlDataCache dataCache, ILicenseSource licenseSource, ILoggerFactory logFactory)
        {
            Bus = bus ?? throw new ArgumentNullException(nameof(bus));
            MyPackageData = dataCache ?? throw new ArgumentNullException(nameof(dataCache));
            LicenseSource = licenseSource ?? throw new ArgumentNullException(nameof(licenseSource));
            // The logger is only created when a factory is supplied; otherwise logging goes to a
            // no-op logger, and the same fallback applies to the factory passed on to device
            // plans.
            Log = logFactory is not null ? logFactory.CreateLogger<LoadPlannerBase>() : NullLogger.Instance;
            LoggerFactory = logFactory ?? NullLoggerFactory.Instance;
        }

        #endregion

        /// <summary>
        /// Plans a <see cref="DeviceArchivePlan"/> for the supplied device. If this is the first device added, this device may be any device, or standalone 
        /// instance on a trunk. If this is not the first device, the device added must match the network trunk that all other devices are on.
        /// </summary>
        /// <param name="device"></param>
        /// <param name="expectedModelName">The model name the device is expected to report.</param>
        /// <exception cref="ArgumentNullException"></exception>
        /// <exception cref="InvalidOperationException"></exception>
        public DeviceArchivePlan AddDevice(RemoteFieldDevice device, String expectedModelName)
        {
            if (device == null)
                throw new ArgumentNullException(nameof(device));

            // The first device sets the trunk, so it is accepted without any comparison.
            if (_Devices.Count > 0)
            {
                // A device is rejected unless both its supervisor and its trunk number match the
                // first plan's device.
                if (_Devices[0].Device.Supervisor != device.Supervisor || _Devices[0].Device.TrunkNumber != device.TrunkNumber)
                    throw new InvalidOperationException("The device provided did not match the trunk of the devices already in the plan");

                // Duplicates are found by comparing device references with ==, so one device can
                // only have one plan.
                if (_Devices.Any(dp => dp.Device == device))
                    throw new InvalidOperationException("The device provided was already added for planning.");
            }

            DeviceArchivePlan plan = new DeviceArchivePlan(Bus, device, MyPackageData, LicenseSource, LoggerFactory, expectedModelName);
            _Devices.Add(plan);

            return plan;
        }

        /// <summary>
        /// Reads all planned files of all added devices and hands each completed file to the callbacks of its device plan.
        /// </summary>
        /// <param name="cancellationToken"></param>
        /// <returns></returns>
        public async Task<IEnumerable<DownloadManagerReadJobResult>> ExecutePlan(CancellationToken cancellationToken, IProgress<FileProgressUpdate>? fileProgess = null, IProgress<IEnumerable<DownloadManagerReadJob>>? jobProgress = null)
        {
            // With no devices there is no device to ask for download manager capabilities, so an
            // empty result is returned without touching the bus.
            if (_Devices.Count == 0)
            {
                Log.LogDebug("No devices were added, empty plan executed");
                return new List<DownloadManagerReadJobResult>();
            }

            // Capabilities come only from the first device; this relies on every device sharing
            // its trunk, as enforced when devices are added.
            var dmCapabilities = await Bus.Submit(new GetDownloadManagerCapabilities(_Devices[0].Device), cancellationToken);

            ScheduleDownloadManagerReadJobs readJobs = new ScheduleDownloadManagerReadJobs
            {
                DownloadManager = dmCapabilities.Reference
            };

            if (fileProgess != null)
                readJobs.FileProgress = fileProgess;
            if (jobProgress != null)
                readJobs.JobProgress = jobProgress;

            // Completed files are routed back by device, and First throws if a device arrives that
            // no plan holds. The callback may run on another thread, so every file callback a plan
            // holds runs there too.
            readJobs.FileCompleteCallback = (device, fileOid, stream) =>
            {
                //WARNING! Very likely will be pushing data across threads, might want to warn consumers.
                _Devices.First(dp => dp.Device == device).ProcessCallbacks(fileOid, stream);
            };

            // Every plan must have been calculated successfully beforehand, because MakeReadJob
            // throws otherwise and the whole execution stops.
            foreach (var devicePlan in _Devices)
                readJobs.AddJob(devicePlan.MakeReadJob());

            // The cancellation token is passed here too, so cancellation reaches the read jobs as
            // well as the capability query above.
            return await Bus.Submit(readJobs, cancellationToken);
        }
    }
}
