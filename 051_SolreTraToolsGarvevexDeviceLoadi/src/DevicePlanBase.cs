/*
 * Builds a download plan for one field device: callers add a CAF and custom file streams, then the
 * plan reads the device's state, resolves current and target package data, and produces a
 * DevicePlanFile per file ID whose excuse flags explain why that file would not be sent. AddCaf
 * turns the CAF into an in-memory stream, records license and option problems in CafExcuses, and
 * prepares an SA bus provisioning packager. DetermineState must run before
 * CalculateAutomaticFiles, because the DeviceInformation, CurrentStateData and TargetStateData
 * getters throw until device information is loaded. CalculateAutomaticFiles runs one strategy per
 * push file of the target state, and FinalizeFilePlan later merges plan-wide excuses into each
 * file. The public add methods and the three option setters call ThrowIfPlanned, so they throw
 * once Frozen is true.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.DeviceLoading.SABusProvisioning;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.LoadingConversions;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Packaging.Licensing;
using Microsoft.Extensions.Logging;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using System.Linq;
using System.IO.Compression;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;

#pragma warning disable CS1591

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    /// <summary>
    /// Subclasses supply UpdateDeviceInformation, which must fill _DeviceInformation, and the SA
    /// bus provisioning strategy. CAF handling, state resolution, the image and archive strategies
    /// and excuse bookkeeping are shared here.
    /// </summary>
    public abstract class DevicePlanBase
    {
        #region Caching values
        /// <summary>
        /// Null means no target was chosen. The setter rejects any assignment once a value is held,
        /// so the first non-null value sticks for the life of the plan.
        /// </summary>
        private uint? _TargetDeviceVersion = null;
        private string _ExpectedModelName = null;
        private bool _DeviceVersionLocked;

        /// <summary>
        /// Backing fields for the state resolved by SetCurrentState; either may stay null when no
        /// package matches the device.
        /// </summary>
        private DeviceInfoFeature _CurrentStateData = null;
        private DeviceInfoFeature _TargetStateData = null;
        #endregion

        /// <summary>
        /// The logger is created here from logFactory, so a factory must be passed at construction.
        /// The other dependencies are only stored and are used later by AddCaf, SetCurrentState and
        /// the strategies.
        /// </summary>
        internal DevicePlanBase(RemoteFieldDevice device, LoadPlannerOptions options, IControlDataCache dataCache, ILicenseSource licenseSource, SABusProvisioningCache sabpCache, ILoggerFactory logFactory)
        {
            Device = device;
            Options = options;
            MyPackageData = dataCache;
            LicenseSource = licenseSource;
            SabpCache = sabpCache;
            LogFactory = logFactory;
            Log = LogFactory.CreateLogger<DevicePlanBase>();
        }

        /// <summary>
        /// Set to true by MarkScheduled.
        /// </summary>
        protected bool _Scheduled = false;

        /// <summary>
        /// Plan-wide flags, ORed in by Fail and merged into every file plan by FinalizeFilePlan.
        /// </summary>
        public PlanExcuseType Excuses { get; protected set; }

        /// <summary>
        /// Read-only view over _FilePlans, which holds custom files as well as files added from the
        /// target state or during finalization.
        /// </summary>
        public IReadOnlyDictionary<FileOid, DevicePlanFile> FilePlans { get { return _FilePlans; } }

        /// <summary>
        /// The package data for the target device firmware version.
        /// </summary>
        protected DeviceImageFeature TargetDeviceImageData { get; set; } = null;

        /// <summary>
        /// Add a CAF to the plan which will allow the system to build CafToArchive and
        /// SA Bus Provisioning files.
        /// </summary>

        public void AddCaf(Caf caf)
        {
            // Passing null leaves every control sequence's Control_Mode as the CAF has it, and no
            // package lookup is made for the logic option.
            AddCaf(caf, null);
        }


        /// <summary>
        /// Add a CAF to the plan which will allow the system to build CafToArchive and
        /// SA Bus Provisioning files, and set the logic to on or off.
        /// </summary>
        /// <param name="caf">the caf</param>
        /// <param name="enableLogic">true if logic should be enabled; false if it should be disabled</param>
        public void AddCaf(Caf caf, bool enableLogic)
        {
            // The cast selects the private overload, which writes enableLogic into every control
            // sequence when the target version supports it.
            AddCaf(caf, (bool?)enableLogic);
        }

        /// <summary>
        /// A plan accepts one CAF. Bad arguments throw, but problems found in the CAF's content are
        /// ORed into CafExcuses instead; ExecuteCafToArchiveStrategy later copies them onto the
        /// archive file. The CAF object itself is changed here (instance number, translation
        /// parameter, control mode) before it is converted.
        /// </summary>
        private void AddCaf(Caf caf, bool? enableLogic)
        {
            ThrowIfPlanned();
            // Moi is assigned only as the last step of this method, so a non-null Moi marks a CAF
            // that was already fully added.
            if ((this.Moi) != null)
                throw new InvalidOperationException("A CAF has already been added to this device plan.");
            if (caf == null)
                throw new ArgumentNullException(nameof(caf));
            // The null-conditional covers a missing ModelName property; a null or empty value
            // throws, so a stored CafRequestedModelName is expected to be non-empty.
            if (String.IsNullOrEmpty(caf.Device.Object.Properties[AttributeSet.ModelName]?.AsString().Value))
                throw new ArgumentException("The given CAF must have the ModelName (70) attribute set on the device object.");

            // The scope attaches the device to every log entry written while the CAF is processed.
            using (this.Log.BeginScope("{Device}", Device))
            {

                // The CAF's device version becomes the plan's target version. Because that setter
                // allows only one value, this throws if a target version was already set on the
                // plan before AddCaf.
                this.TargetDeviceVersion = (uint)caf.Device.Version;

                // For a BACnet device the CAF's object instance is rewritten to the device's
                // instance number, so the archive built below carries the instance of the device
                // being loaded.
                if (this.Device is BACnetDevice mybcdevice && caf.Device.Object.Instance != mybcdevice.InstanceNumber)
                {
                    caf.Device.Object.Instance = (int)mybcdevice.InstanceNumber;
                }

                this.CafRequestedModelName = caf.Device.Object.Properties[AttributeSet.ModelName]?.AsString().Value;

                // Check for other licenses that might be required for applications with sabus chilren or generic interfaces
                if (caf.Device.SensorActuatorBus != null)
                {
                    // Each SA bus sub-device is checked in turn: generic interfaces need a
                    // licensed "download" capability, and other devices need a resolved model. A
                    // failure adds an excuse and the loop continues with the next device.
                    foreach (var subDev in caf.Device.SensorActuatorBus.Devices)
                    {
                        if (subDev.IsGenericInterface)
                        {
                            if (subDev.GenericInterface?.InterfaceModel != null)
                            {
                                var subResults = subDev.GenericInterface.InterfaceModel.Feature.Package.Capabilities.CheckCapability("download", this.LicenseSource, true);
                                // Logs every query result of the capability check at debug level,
                                // whatever the overall result.
                                Log.LogDebug("License check for {InterfaceName}:{InterfaceRevision} download: {subResults}", subDev.GenericInterface.InterfaceName, subDev.GenericInterface.InterfaceRevision, subResults.QueryResults.Select(x => x.ToString()));
                                if (subResults.Result != LicenseState.Licensed)
                                {
                                    Log.LogInformation("{InterfaceName}:{InterfaceRevision} is not licensed for download", subDev.GenericInterface.InterfaceName, subDev.GenericInterface.InterfaceRevision);
                                    // An unlicensed interface does not stop the CAF from being
                                    // added; it only marks the plan through CafExcuses.
                                    CafExcuses |= PlanExcuseType.LicenseRequirementMiss;
                                }
                            }
                            else
                            {
                                Log.LogInformation("The application cannot be license-validated due to a missing generic interface model: {InterfaceName}:{InterfaceRevision}", subDev.GenericInterface?.InterfaceName, subDev.GenericInterface?.InterfaceRevision);
                                // Without an interface model the license cannot be checked at all,
                                // which is recorded as a missing package rather than a license
                                // miss.
                                this.CafExcuses |= PlanExcuseType.MissingOtherPackage;
                            }
                        }
                        else
                        {
                            // The model name is read only for the log entry below; the decision
                            // rests on Model being null.
                            var subModelName = subDev.Object.Properties[AttributeSet.DeviceModelName]?.AsString()?.Value;
                            if (subDev.Model == null)
                            {
                                Log.LogInformation("The application cannot be license-validated due to a missing SA device model: {deviceModelName}({ClassId}:{Instance})", subModelName, subDev.Object.ClassId, subDev.Object.Instance);
                                this.CafExcuses |= PlanExcuseType.MissingOtherPackage;
                            }
                        }
                    }
                }

                // set the locale on the appropriate device (only if the application supports them)
                SolreTra.Tools.Garvevex.Applications.Controllers.Object appObj = caf.Device.SensorActuatorBus?.Devices
                    .Where(dev => (long)dev.Object.ClassId == (long)(ClassSet.Application))
                    .FirstOrDefault()
                    ?.Object;
                // appObj is the object of the first SA bus device whose class ID equals the
                // Application class. Without such a device no translation parameter is written.
                if (appObj != null)
                {
                    // The parameter is written only when the CAF's class data declares
                    // TranslationParameter for the Application class, since the property would not
                    // otherwise be expected on the object.
                    var hasTranslationParam = caf.ClassData.GetProperties(ClassSet.Application).Where(p => p.Id== AttributeSet.TranslationParameter).Any();
                    
                    if (hasTranslationParam == true)
                    {
                        // The CAF's locale value, cast to ushort, serves as the language file ID
                        // for the package lookup.
                        var LangFileId = (ushort)caf.Locale;
                        var LangResult = this.MyPackageData.GetDisplayLanguageData(LangFileId);
                        // Both conditions must hold; otherwise the application's
                        // TranslationParameter keeps the value it has in the CAF.
                        if (LangFileId != 0x0007 && LangResult != "") //0x7 is english, not needed since UIStringFileIdAttribute defaults to 0x7 anyways.
                        {
                            // The looked-up string is wrapped as HexBinary and written straight
                            // into the application object before the CAF is converted below.
                            appObj.Properties[AttributeSet.TranslationParameter].AsHexBinary().Value = new SolreTra.Tools.Garvevex.Objects.HexBinary(LangResult);
                        }
                    }
                }

                // Create the provisioning store (could still be empty)
                this.SABusProvisioningPackager = new ProvisioningPackager(this.MyPackageData, this.LicenseSource, this.LogFactory);
                // The packager is filled from the CAF here and kept in SABusProvisioningPackager
                // for the provisioning strategy; it may hold no data if the CAF provisions
                // nothing.
                this.SABusProvisioningPackager.AddFromCaf(caf);

                // Set the logic state
                if (enableLogic.HasValue)
                {
                    // The feature is looked up at the CAF's model name and device version to learn
                    // the device type and whether disabling logic is supported.
                    DeviceInfoFeature feature = null;
                    if (this.CafRequestedModelName != null)
                    {
                        var requestInfo = new DeviceIdentifier(this.CafRequestedModelName, (uint)caf.Device.Version);
                        feature = this.MyPackageData.GetLatestDeviceInfoAtVersion(requestInfo);
                    }

                    if (feature != null)
                    {
                        // ZigBee field routers skip the logic change entirely; it is only logged,
                        // and no excuse is added.
                        if (feature.DeviceType != DeviceType.ZigBeeFieldRouter)
                        {
                            // Enabling logic is always applied here; disabling requires
                            // HardwareOutputsInactiveWhenLogicDisabled. When unsupported, no
                            // control sequence is changed and UnsupportedOption is recorded.
                            if (!feature.HardwareOutputsInactiveWhenLogicDisabled && !enableLogic.Value)
                            {
                                Log.LogInformation("Disable Logic is not supported for the target version");
                                CafExcuses |= PlanExcuseType.UnsupportedOption;
                            }
                            else
                            {
                                foreach (var dgm in caf.ControlSequences)
                                {
                                    // Every control sequence gets the same Control_Mode value.
                                    dgm.Object.Properties[AttributeSet.Control_Mode].AsBoolean().Value = enableLogic.Value;
                                }
                            }
                        }
                        else Log.LogDebug("Skipped enableLogic={enableLogic} for {deviceType}", enableLogic.Value, feature.DeviceType);
                    }
                    else
                    {
                        // With no package for the CAF's model and version the logic state cannot
                        // be checked, so nothing is changed and the plan is marked.
                        CafExcuses |= PlanExcuseType.NoPackageForTargetDeviceVersion;
                    }
                }

                // Create the CAF2ARCHIVE file
                this.Moi = new MemoryStream(4096);
                // The converted CAF is written into Moi, which ExecuteCafToArchiveStrategy later
                // rewinds and serves. Doing this last means Moi stays null if any earlier step
                // threw.
                SolreTra.Tools.Garvevex.LoadingConversions.LoadingConversions.CafToMoi(caf, this.Moi);
            }
        }

#pragma warning restore


        /// <summary>
        /// Add send a file to a specific File ID on a <see cref="RemoteFieldDevice"/>. Some file types will not sync this with a specific
        /// file and instead use their own strategy to download. Use <paramref name="loader"/> to supply an opened stream of data that
        /// will then be buffered and available to the receiver. For efficiency purposes, this stream will open only when the receipt is
        /// being written to the device.
        /// </summary>
        /// <param name="fileID">the target file OID</param>
        /// <param name="loader">function that returns an opened stream of data</param>
        public void AddFileStream(FileOid fileID, Func<Stream> loader)
        {
            // The loader is only stored; it is not invoked here.
            ThrowIfPlanned();
            if (loader == null)
                throw new ArgumentNullException(nameof(loader));
            // A null length tells the file plan that the size is not known in advance.
            this.AddCustomFile(fileID, loader, null);
        }


        /// <summary>
        /// Add send a file to a specific File ID on a <see cref="RemoteFieldDevice"/>. Some file types will not sync this with a specific
        /// file and instead use their own strategy to download. Use <paramref name="loader"/> to supply an opened stream of data that
        /// will then be buffered and available to the receiver.
        /// </summary>
        /// <param name="fileID">the target file OID</param>
        /// <param name="loader">function that returns an opened stream of data</param>
        /// <param name="dataLength">the length of the data (to optimize memory allocation). Must be accurate</param>
        public void AddFileStream(FileOid fileID, Func<Stream> loader, long dataLength)
        {
            ThrowIfPlanned();
            if (loader == null)
                throw new ArgumentNullException(nameof(loader));
            // dataLength is stored as given and is not checked against the stream.
            this.AddCustomFile(fileID, loader, dataLength);
        }

        /// <summary>
        /// allows this to be overridden for IOM downloads
        /// </summary>
        protected DevicePlanFile AddCustomFile(FileOid fileID, Func<Stream> loader, long? dataLength)
        {
            // Custom files must be added before CalculateAutomaticFiles. A file the target state
            // also pushes keeps the custom plan: ExecuteStrategy's default case returns null for
            // it, while a built-in strategy's non-null container flags RequestConflict in
            // AddFileFromTarget.
            if (this._FilePlans.ContainsKey(fileID))
                throw new InvalidOperationException("Cannot add the same file OID twice");
            // Every plan created from a loader starts with IncompatibleFileType set, the same as
            // plans created in AddFileFromTarget.
            var plan = new DevicePlanFile(this) { FileID = fileID, Loader = loader, DataLength = dataLength, Excuses = PlanExcuseType.IncompatibleFileType };
            this._FilePlans.Add(fileID, plan);
            // The entry in CustomFiles lets ExecuteStrategy tell a caller-supplied file apart from
            // one nobody asked for.
            this.CustomFiles.Add(fileID, plan);
            return plan;
        }

        /// <summary>
        /// Subset of _FilePlans added through AddCustomFile, keyed by the same file IDs.
        /// </summary>
        protected readonly Dictionary<FileOid, DevicePlanFile> CustomFiles = new Dictionary<FileOid, DevicePlanFile>();


        /// <summary>
        /// Guard called by every public method that changes the plan's inputs.
        /// </summary>
        protected void ThrowIfPlanned()
        {
            if (this.Frozen)
                throw new InvalidOperationException("No more data can be added to the device as the plan was already calculated.");
        }

        /// <summary>
        /// Model name read from the CAF in AddCaf; null when no CAF was added. Checked against the
        /// device and ExpectedModelName in ExecuteCafToArchiveStrategy.
        /// </summary>
        protected string CafRequestedModelName = null;
        /// <summary>
        /// Excuses gathered while adding the CAF; applied only to the archive file, not to the
        /// whole plan.
        /// </summary>
        protected PlanExcuseType CafExcuses = PlanExcuseType.None;

        /// <summary>
        /// The converted CAF; null until AddCaf completes.
        /// </summary>
        protected MemoryStream Moi = null;

        /// <summary>
        /// All file plans of this device keyed by file ID; a second entry for the same ID is never
        /// added.
        /// </summary>
        protected readonly Dictionary<FileOid, DevicePlanFile> _FilePlans = new Dictionary<FileOid, DevicePlanFile>();

        /// <summary>
        /// The target device version. If left null, the device version will be automatically determined. If set,
        /// a version-specific firmware and feature set will be loaded.
        /// </summary>
        public uint? TargetDeviceVersion
        {
            get
            {
                return this._TargetDeviceVersion;
            }
            set
            {
                // The set-once check comes before ThrowIfPlanned, so a second assignment reports
                // the set-once error even after planning.
                if (_TargetDeviceVersion.HasValue)
                    throw new InvalidOperationException("The target device version can only be set once.");
                this.ThrowIfPlanned();
                this._TargetDeviceVersion = value;
            }
        }

        /// <summary>
        /// If set, requires the model name of the device during device info state validation to match the specified name. If either
        /// the device state does not match or if there is no image available for the specified model name, the device plan will fail
        /// with the <see cref="PlanExcuseType.ModelNameMismatch"/> flag.
        /// </summary>
        public string ExpectedModelName
        {
            get
            {
                return this._ExpectedModelName;
            }
            set
            {
                this.ThrowIfPlanned();
                // An empty string throws, null clears the expectation, and any other value is
                // stored as given.
                switch (value)
                {
                    case "":
                        throw new ArgumentException("Must provide a non-blank Model Name, or null to not have an expected Model Name");
                    default:
                        this._ExpectedModelName = value;
                        break;
                }
            }
        }

        /// <summary>
        /// If set, prevents the firmware planner from looking outside of the targeted device version
        /// when fetching firmware or firmware-related files. This value exists primarily so that firmware
        /// can be downgraded only up to the target version and no farther.
        /// </summary>
        public bool DeviceVersionLocked
        {
            get
            {
                return this._DeviceVersionLocked;
            }
            set
            {
                // Can be changed any number of times until the plan is frozen; SetCurrentState
                // reads it only when no target version is set.
                ThrowIfPlanned();
                this._DeviceVersionLocked = value;
            }
        }

        /// <summary>
        /// Set by the constructor; subclasses may replace it.
        /// </summary>
        public RemoteFieldDevice Device { get; protected set; }

        public ControllerInformation DeviceInformation
        {
            get
            {
                // _DeviceInformation is filled by UpdateDeviceInformation, which DetermineState
                // calls; before that, reading this property throws.
                if (_DeviceInformation == null)
                    throw new InvalidOperationException("Information was not retrieved yet. Something must call DetermineState on this device plan first.");
                else
                    return _DeviceInformation;
            }
        }

        /// <summary>
        /// Filled by the subclass in UpdateDeviceInformation; DetermineState calls that only while
        /// this is null, so the information is loaded once per plan.
        /// </summary>
        protected ControllerInformation _DeviceInformation = null;

        /// <summary>
        /// If true (after DetermineState is called), determines whether a firmware change is required to put this device into a state that the system is qualified to operate with.
        /// </summary>
        internal bool FirmwareChangeRequired => (this.TargetDeviceVersion != null && this.TargetDeviceVersion != this.DeviceInformation.AcsVersion);


        /// <summary>
        /// Detailed information about what files are expected to be downloaded when performing the plan
        /// </summary>
        public DeviceInfoFeature CurrentStateData
        {
            get
            {
                // The guard tests _DeviceInformation, not the state field, so after DetermineState
                // this can still return null when no package matched or the model name was
                // missing.
                if (_DeviceInformation == null)
                    throw new InvalidOperationException("Information was not retrieved yet. Something must call DetermineState on this device plan first.");
                else return _CurrentStateData;
            }
            // Set by SetCurrentState.
            protected set { _CurrentStateData = value; }
        }

        public DeviceInfoFeature TargetStateData
        {
            get
            {
                // As with CurrentStateData, a null result after DetermineState means no target
                // package was resolved.
                if (_DeviceInformation == null)
                    throw new InvalidOperationException("Information was not retrieved yet. Something must call DetermineState on this device plan first.");
                else return _TargetStateData;
            }
            protected set { _TargetStateData = value; }
        }


        /// <summary>
        /// Requires DetermineState first, because the properties read here throw otherwise. Every
        /// push file of the target state gets a plan entry, even when its strategy returns no
        /// container.
        /// </summary>
        internal async Task CalculateAutomaticFiles(CancellationToken cancellationToken)
        {
            // Fail only updates plans that already exist, such as custom files; files finalized
            // later pick the flag up from Excuses in FinalizeFilePlan.
            if (TargetStateData == null)
            {
                Fail(PlanExcuseType.NoPackageForTargetDeviceVersion);
                return;
            }
            // Unlike the missing target, this conflict does not stop processing, so all push files
            // are still planned and carry the flag.
            if (Options.IncludeFirmwareImages == FilePreference.Never && FirmwareChangeRequired)
            {
                Log.LogInformation("Firmware change required but preferences say to never send firmware");
                Fail(PlanExcuseType.RequestConflict);
            }
            // get the push files that we are expecting to take action on
            // see if the push data is meaningful
            foreach (var pushData in TargetStateData.PushFiles.Values)
            {
                // The scope tags each strategy's log entries with the file being planned.
                using (Log.BeginScope("{FileID}", pushData.FileID))
                {
                    // Push files are handled one after another; each asynchronous strategy
                    // completes before the next file starts.
                    FileObjectContainer container = await ExecuteStrategy(pushData, cancellationToken);
                    // The cast relies on the push file's numeric ID matching the FileOid values.
                    AddFileFromTarget((FileOid)pushData.FileID, container);
                }
            }
        }

        /// <summary>
        /// Registers the strategy result for one file. If the ID is already planned, for example as
        /// a custom file, the existing plan is kept and a non-null container only adds
        /// RequestConflict; a null container changes nothing.
        /// </summary>
        internal DevicePlanFile AddFileFromTarget(FileOid fileID, FileObjectContainer container)
        {
            // A container built for another file ID would put its data under the wrong key, so the
            // mismatch throws.
            if (container != null && container.FileID != fileID)
                throw new ArgumentException("Mismatch file ID", nameof(container));

            DevicePlanFile plan;
            if (_FilePlans.TryGetValue(fileID, out plan))
            {
                // We're fine if we're totally overwriting the excuse with a null container
                if (container != null)
                {
                    Log.LogInformation("Two sources of data conflicted for {fileID}", fileID);
                    plan.Excuses |= PlanExcuseType.RequestConflict;
                }
            }
            else
            {
                // A null container yields a plan with no loader, no version, Required false and
                // only IncompatibleFileType; otherwise the container's values are copied and
                // IncompatibleFileType is added to its excuses.
                plan = new DevicePlanFile(this) { FileID = fileID, Version = container?.Version, Loader = container?.Loader, DataLength = container?.DataLength, Required = container?.Required ?? false, Excuses = (container?.Excuses ?? PlanExcuseType.None) | PlanExcuseType.IncompatibleFileType };
                _FilePlans.Add(fileID, plan);
            }
            return plan;
        }

        /// <summary>
        /// Picks the strategy from the push file's PushStrategy. Unknown strategies give a
        /// NotRequested container, except for a file added as a custom file, where null is returned
        /// so the caller's plan stays unchanged.
        /// </summary>
        internal async Task<FileObjectContainer> ExecuteStrategy(DeviceInfoPushFile pushData, CancellationToken cancellationToken)
        {
            FileObjectContainer container = null;
            switch (pushData.PushStrategy)
            {
                case FilePushStrategy.LatestImageForAcs:
                case FilePushStrategy.LatestImage:
                    container = this.ExecuteLatestImageStrategy(pushData);
                    break;
                case FilePushStrategy.LatestImageForRadio:
                    container = this.ExecuteLatestImageForRadioStrategy(pushData);
                    break;
                case FilePushStrategy.CafSABusProvisioning:
                    container = await this.ExecuteCafSABusProvisioningStrategy(pushData, cancellationToken);
                    break;
                case FilePushStrategy.CafToArchive:
                    container = this.ExecuteCafToArchiveStrategy(pushData);
                    break;
                default:
                    if (this.CustomFiles.ContainsKey((FileOid)pushData.FileID) == false)
                        container = new FileObjectContainer((FileOid)pushData.FileID) { Excuses = PlanExcuseType.NotRequested };
                    break;
            }

            return container;
        }

        /// <summary>
        /// Fills a container from the target image package for one firmware file. Required is set
        /// for BootCode when the device reports MainCodeRequired, for MainCode when it is
        /// Operational, and for any file other than BootCode and RadioCode when
        /// FirmwareChangeRequired is true.
        /// </summary>
        internal FileObjectContainer ExecuteLatestImageStrategy(DeviceInfoPushFile pushData)
        {
            FileObjectContainer container = new FileObjectContainer((FileOid)pushData.FileID);
            if (pushData.FileID == (uint)FileOid.BootCode && DeviceInformation.SystemStatus == JalberioSystemStatus.MainCodeRequired)
                container.Required = true;
            if (pushData.FileID == (uint)FileOid.MainCode && DeviceInformation.SystemStatus == JalberioSystemStatus.Operational)
                container.Required = true;

            // The device's current version string is picked by file: fixed boot version, radio
            // code version, or the general firmware version for every other file.
            String currentVersion = null;
            switch ((FileOid)pushData.FileID)
            {
                case FileOid.BootCode:
                    currentVersion = DeviceInformation.FixedBootVersion;
                    break;
                case FileOid.RadioCode:
                    currentVersion = DeviceInformation.RadioCodeVersion;
                    break;
                default:
                    currentVersion = DeviceInformation.FirmwareVersion;
                    if (FirmwareChangeRequired)
                        container.Required = true;
                    break;
            }

            DeviceImageFile imageFile;
            // Without image data for the target, or without this file in it, the container is
            // returned with no loader.
            if (TargetDeviceImageData == null || !TargetDeviceImageData.Files.TryGetValue((uint)container.FileID, out imageFile))
            {
                container.Excuses |= PlanExcuseType.NoPackageForFile;
                return container;
            }
            // An image whose version differs from the requested target fails the whole plan, but
            // the container is still filled so the file remains listed.
            if (this.TargetDeviceVersion != null && this.TargetDeviceVersion != TargetDeviceImageData.DeviceVersion)
            {
                Log.LogInformation("Image device-version {imageDeviceVersion} did not match target device-version {targetDeviceVersion}", TargetDeviceImageData.DeviceVersion, this.TargetDeviceVersion.Value);
                Fail(PlanExcuseType.RequestConflict);
            }

            container.Loader = imageFile.Loader;
            container.Version = imageFile.Version;
            container.DataLength = imageFile.DataLength;

            // An image entry lacking a version or a loader cannot be sent, so the container is
            // returned flagged rather than half-filled.
            if (container.Version == null || container.Loader == null)
            {
                container.Excuses |= PlanExcuseType.InvalidPackageData;
                return container;
            }

            Version CurrentVersion;
            // If the current version cannot be parsed, only the Never preference marks the file
            // unnecessary; every other preference leaves it eligible, since no comparison is
            // possible.
            if (!Version.TryParse(currentVersion, out CurrentVersion))
            {
                // We don't know what version is the current version (IE: pre-ABCU18 fixed boot, AHU in service mode, other cases)
                Log.LogWarning("Could not parse a Version: " + currentVersion);
                if (Options.IncludeFirmwareImages == FilePreference.Never)
                    container.Excuses |= PlanExcuseType.NotNecessary;
            }
            else
            {
                // Never always adds NotNecessary, and RequiredOnly adds it unless a firmware
                // change is required. UpgradeOnly adds it when the image is not newer and no
                // change is required: current 2.1.0 with image 2.1.0 gives NotNecessary, while
                // image 2.2.0 stays eligible. Other preference values add nothing.
                switch (Options.IncludeFirmwareImages)
                {
                    case FilePreference.Never:
                        container.Excuses |= PlanExcuseType.NotNecessary;
                        break;
                    case FilePreference.RequiredOnly:
                        Log.LogDebug("Firmware required: {firmwareChangeRequired}, switching to {targetVersion} from {currentVersion}", FirmwareChangeRequired, imageFile.Version, CurrentVersion);
                        if (!FirmwareChangeRequired)
                            container.Excuses |= PlanExcuseType.NotNecessary;
                        break;
                    case FilePreference.UpgradeOnly:
                        Log.LogDebug("Comparison: Selected package {targetVersion} vs current {currentVersion}", imageFile.Version, CurrentVersion);
                        if (CurrentVersion != null && imageFile.Version <= CurrentVersion && !FirmwareChangeRequired)
                            container.Excuses |= PlanExcuseType.NotNecessary;
                        break;

                }
            }
            return container;
        }

        /// <summary>
        /// Sets the flag that this plan was scheduled.
        /// </summary>
        internal void MarkScheduled()
        {
            this._Scheduled = true;
        }

        /// <summary>
        /// Implementations must leave _DeviceInformation non-null, because DetermineState reads its
        /// ModelName right after this call.
        /// </summary>
        protected abstract Task UpdateDeviceInformation(CancellationToken cancellationToken);

        /// <summary>
        /// Loads device information once, then resolves package state. With a null model name no
        /// lookup is possible, so both state properties stay null and CalculateAutomaticFiles later
        /// fails with NoPackageForTargetDeviceVersion.
        /// </summary>
        internal async Task<ControllerInformation> DetermineState(CancellationToken cancellationToken)
        {
            if (this._DeviceInformation == null)
                await UpdateDeviceInformation(cancellationToken);
            if (this._DeviceInformation.ModelName == null)
                return _DeviceInformation;

            this.SetCurrentState();
            return _DeviceInformation;
        }

        /// <summary>
        /// Resolves CurrentStateData, TargetStateData and TargetDeviceImageData from the package
        /// cache. An explicit target version wins; otherwise, when the current state is known, the
        /// target follows the newest image unless DeviceVersionLocked is set.
        /// </summary>
        protected void SetCurrentState()
        {
            if (this._DeviceInformation == null)
                throw new InvalidOperationException("_DeviceInformation cannot be null in: SetCurrentState");
            if (this._DeviceInformation.ModelName == null)
                throw new InvalidOperationException("ModelName cannot be null in: SetCurrentState");

            DeviceIdentifier reqInfo;
            // A device that reports a version is looked up at that version first. The unversioned
            // fallback is accepted only when that package itself has no DeviceVersion, so a
            // package built for a different version is never taken as the current state.
            if (this._DeviceInformation.AcsVersion.HasValue)
            {
                reqInfo = new DeviceIdentifier(_DeviceInformation.ModelName, _DeviceInformation.AcsVersion.Value);
                this.CurrentStateData = this.MyPackageData.GetLatestDeviceInfoAtVersion(reqInfo);

                // If not supported, check for an unversioned device with the same model name. This will be the case
                // for things like the GMX controllers where the software is not versioned but the actual firmware is.

                if (this.CurrentStateData == null)
                {
                    // check without the device version:
                    var withoutVersion = MyPackageData.GetLatestDeviceInfoWithoutVersion(reqInfo.ModelName);
                    if (withoutVersion != null && withoutVersion.DeviceVersion == null)
                        this.CurrentStateData = withoutVersion;
                }
            }
            else
            {
                // Version 0 marks an unversioned device; the DeviceVersion > 0 checks below use it
                // to avoid reusing an unversioned current state as the target.
                reqInfo = new DeviceIdentifier(_DeviceInformation.ModelName, 0);
                this.CurrentStateData = MyPackageData.GetLatestDeviceInfoWithoutVersion(_DeviceInformation.ModelName);
            }

            if (this.TargetDeviceVersion.HasValue)
            {
                // An explicit target version uses the device's own model name, so target state and
                // image are looked up at that version regardless of what the device runs now.
                var target = reqInfo.WithVersion(TargetDeviceVersion.Value);
                this.TargetStateData = MyPackageData.GetLatestDeviceInfoAtVersion(target);
                this.TargetDeviceImageData = MyPackageData.GetLatestDeviceImageAtVersion(target);
            }
            else if (this.CurrentStateData != null)
            {
                if (!DeviceVersionLocked)
                {
                    // Unlocked, the newest image for the model decides the target, and that
                    // image's version selects the matching info package.
                    this.TargetDeviceImageData = MyPackageData.GetLatestDeviceImage(reqInfo.ModelName);
                    if (TargetDeviceImageData != null)
                    {
                        if (TargetDeviceImageData.DeviceVersion.HasValue)
                            this.TargetStateData = MyPackageData.GetLatestDeviceInfoAtVersion(reqInfo.WithVersion(TargetDeviceImageData.DeviceVersion.Value));
                        else
                            this.TargetStateData = MyPackageData.GetLatestDeviceInfoWithoutVersion(reqInfo.ModelName);
                    }
                    else
                    {
                        Log.LogTrace("Did not find any image for {model}", reqInfo.ModelName);
                        // When no image exists, a versioned device keeps its current state as the
                        // target; an unversioned one gets no target, and CalculateAutomaticFiles
                        // later fails.
                        if (reqInfo.DeviceVersion > 0)
                            this.TargetStateData = CurrentStateData;
                    }
                }
                else if (reqInfo.DeviceVersion > 0)
                {
                    // Locked, the image is taken at the device's current version and the target
                    // state equals the current state; an unversioned locked device gets neither.
                    TargetDeviceImageData = MyPackageData.GetLatestDeviceImageAtVersion(reqInfo);
                    TargetStateData = CurrentStateData;
                }
            }

            // Logs the three resolved features, any of which may be null.
            Log.LogInformation("Features: Current={currentInfoFeature}, Target={targetInfoFeature}, Image={targetImageFeature}", CurrentStateData, TargetStateData, TargetDeviceImageData);
        }

        /// <summary>
        /// Plans the radio code from the newest radio image for the device's radio type and radio
        /// version. Devices that report no radio code version, or one that cannot be parsed, get
        /// NotApplicable.
        /// </summary>
        internal FileObjectContainer ExecuteLatestImageForRadioStrategy(DeviceInfoPushFile pushData)
        {
            FileObjectContainer container = new FileObjectContainer((FileOid)pushData.FileID);
            if (String.IsNullOrEmpty(DeviceInformation.RadioCodeVersion))
            {
                container.Excuses |= PlanExcuseType.NotApplicable;
                return container;
            }

            if (!TryParseRadioCodeVersions(DeviceInformation.RadioCodeVersion, out var versions))
            {
                Log.LogWarning("Could not parse {RadioCodeVersion} into component parts for radio code", DeviceInformation.RadioCodeVersion);
                container.Excuses |= PlanExcuseType.NotApplicable;
                return container;
            }

            // sysVersion is compared against the image version below; radioVersion selects the
            // radio image.
            var (sysVersion, radioVersion) = versions;

            // The radio type comes from the current state's device type, so CurrentStateData must
            // be resolved before this strategy runs.
            var radioInfo = new RadioIdentifier(CurrentStateData.DeviceType == DeviceType.ZigBeeFieldRouter ? RadioType.Router : RadioType.Flag, radioVersion);
            DeviceImageFeature radioImage = MyPackageData.GetLatestRadioImage(radioInfo);
            if (radioImage == null)
            {
                container.Excuses |= PlanExcuseType.NoPackageForFile;
                return container;
            }

            DeviceImageFile imageFile;
            // A radio image without a RadioCode file is bad package data, unlike a missing image,
            // which is NoPackageForFile.
            if (!radioImage.Files.TryGetValue((uint)FileOid.RadioCode, out imageFile))
            {
                container.Excuses |= PlanExcuseType.InvalidPackageData;
                return container;
            }

            Log.LogInformation("Radio Image Feature = {radioImageFeature}", radioImage);

            container.Loader = imageFile.Loader;
            container.Version = imageFile.Version;
            container.DataLength = imageFile.DataLength;

            if (container.Version == null || container.Loader == null)
            {
                container.Excuses |= PlanExcuseType.InvalidPackageData;
                return container;
            }


            // Never and RequiredOnly both add NotNecessary, because this strategy never marks
            // radio code as required. UpgradeOnly adds it when the image version is not above the
            // system version, for example image 3.1 against system 3.1. Other preference values
            // add nothing.
            switch (Options.IncludeWirelessFirmwareImages)
            {
                case FilePreference.Never:
                case FilePreference.RequiredOnly:
                    container.Excuses |= PlanExcuseType.NotNecessary;
                    break;
                case FilePreference.UpgradeOnly:
                    Log.LogDebug("Comparison: Selected package {targetVersion} vs current {currentVersion}", imageFile.Version, sysVersion);
                    if (sysVersion != null && imageFile.Version <= sysVersion)
                        container.Excuses |= PlanExcuseType.NotNecessary;
                    break;
            }


            return container;
        }


        /// <summary>
        /// Splits a version such as "1.2.3-45" into (1.2.3, 45); without a dash the whole string is
        /// the system version and the radio version is 0. Only the first two dash-separated parts
        /// are read. The tuple is assigned even when parsing fails, and the input must be non-null.
        /// </summary>
        internal static bool TryParseRadioCodeVersions(string coprocessorVersion, out (Version, uint) versions)
        {
            string sysVersionString = coprocessorVersion;
            uint radioVersion = 0;
            bool result = true;
            if (coprocessorVersion.Contains("-"))
            {
                var bits = coprocessorVersion.Split('-');
                sysVersionString = bits[0];

                // Parses the text after the first dash; a parse failure leaves radioVersion at 0
                // and sets the result to false.
                result = uint.TryParse(bits[1], out radioVersion);
            }

            // The &= keeps an earlier radio-number failure from being overwritten by a successful
            // system-version parse.
            result &= Version.TryParse(sysVersionString, out var sysVersion);
            versions = (sysVersion, radioVersion);
            return result;
        }

        /// <summary>
        /// Serves the converted CAF for the archive file ID. Without a CAF the file is
        /// NotRequested; with one it is always Required and inherits CafExcuses. Model-name checks
        /// may fail the whole plan, and the loader is set even then.
        /// </summary>
        private FileObjectContainer ExecuteCafToArchiveStrategy(DeviceInfoPushFile pushData)
        {
            FileObjectContainer container = new FileObjectContainer((FileOid)pushData.FileID);

            if (this.Moi == null)
            {
                // it will never be the case that the app will be pushed without a CAF file.
                container.Excuses |= PlanExcuseType.NotRequested;
                return container;
            }
            // From here on the file is required, so any excuse added below blocks a file the
            // device must receive.
            container.Required = true;

            container.Excuses |= this.CafExcuses;

            // This is the model name the device itself reports.
            string onlineModelName = DeviceInformation.ModelName;
            // Without both names no comparison is possible, so the plan fails as a mismatch; the
            // checks below still run.
            if (this.CafRequestedModelName == null || onlineModelName == null)
            {
                Log.LogInformation("Model Name missing, cannot validate CAF");
                Fail(PlanExcuseType.ModelNameMismatch);
                container.Excuses |= PlanExcuseType.ModelNameMismatch;
            }
            Log.LogDebug("CAF is for {requestedModel}", this.CafRequestedModelName);
            // A CAF model that differs from ExpectedModelName is still accepted when it is one of
            // the current state's alternate model names; without a current state no alternates
            // exist, so any difference conflicts.
            if (this.ExpectedModelName != null && this.CafRequestedModelName != this.ExpectedModelName)
            {
                if (CurrentStateData == null || !CurrentStateData.AlternateModelNames.Contains(CafRequestedModelName))
                {
                    Log.LogInformation("Model Name for the CAF {cafRequestedModelName} and all alternates are incompatible with device expected value {expectedModelName}", CafRequestedModelName, ExpectedModelName);
                    Fail(PlanExcuseType.RequestConflict);
                    container.Excuses |= PlanExcuseType.RequestConflict;
                }
            }
            // The same alternate-name rule applies when comparing the CAF's model with the model
            // the device reports.
            if (onlineModelName != this.CafRequestedModelName)
            {
                if (CurrentStateData == null || !CurrentStateData.AlternateModelNames.Contains(CafRequestedModelName))
                {
                    Log.LogInformation("Model Name for CAF {cafRequestedModelName} and all alternates do not match online value {onlineModelName}", CafRequestedModelName, onlineModelName);
                    Fail(PlanExcuseType.ModelNameMismatch);
                    container.Excuses |= PlanExcuseType.ModelNameMismatch;
                }
            }

            // For GZip the stream is compressed once, now, into its own buffer. leaveOpen keeps
            // compressedStream usable after the GZipStream is disposed, and that disposal writes
            // the final compressed bytes before the length is read.
            if (pushData.Compression == FileCompression.GZip)
            {
                var compressedStream = new MemoryStream(2048);
                this.Moi.Position = 0;
                using (var gz = new GZipStream(compressedStream, CompressionMode.Compress, true))
                {
                    Moi.CopyTo(gz);
                }
                // Every call rewinds and returns the same stream instance, so disposing it would
                // break later calls to the loader.
                container.Loader = () =>
                {
                    compressedStream.Position = 0;
                    return compressedStream;
                };
                // The length is the compressed size, taken after the GZipStream was closed.
                container.DataLength = compressedStream.Length;
            }
            else
            {
                // Uncompressed, the loader serves the CAF stream itself, rewound on each call.
                container.Loader = () =>
                {
                    Moi.Position = 0;
                    return Moi;
                };
                container.DataLength = Moi.Length;
            }
            return container;
        }

        /// <summary>
        /// The exception recorded by Fail(Exception); public, so it can also be set from outside.
        /// </summary>
        public Exception Exception { get; set; }

        /// <summary>
        /// Only plans present at the time of the call are updated; plans created later receive the
        /// flag when FinalizeFilePlan merges Excuses.
        /// </summary>
        internal void Fail(PlanExcuseType excuse)
        {
            this.Excuses |= excuse;
            foreach (var thePlan in _FilePlans.Values)
            {
                thePlan.Excuses |= excuse;
            }
        }

        /// <summary>
        /// Records the Exception excuse on the plan and its files and keeps the exception for
        /// callers.
        /// </summary>
        internal void Fail(Exception exception)
        {
            this.Fail(PlanExcuseType.Exception);
            this.Exception = exception;
        }

        /// <summary>
        /// Completes the plan for one file the device describes in receiveMetadata. A file without
        /// a plan gets one: InvalidPackageData is set, unless the plan already failed with
        /// NoPackageForTargetDeviceVersion, since that flag already explains the missing data.
        /// </summary>
        internal DevicePlanFile FinalizeFilePlan(FileOid fileID, DeviceInfoPushFile receiveMetadata)
        {
            DevicePlanFile plan;
            if (!this._FilePlans.TryGetValue(fileID, out plan))
            {
                PlanExcuseType mask = this.Excuses.HasFlag(PlanExcuseType.NoPackageForTargetDeviceVersion) ? PlanExcuseType.None : PlanExcuseType.InvalidPackageData;
                plan = new DevicePlanFile(this) { FileID = fileID, Excuses = mask };
                _FilePlans.Add(fileID, plan);
            }
            // Size compatibility is checked against the device's metadata before plan-wide excuses
            // are merged in.
            plan.CalculateFileSizeCompatibility(receiveMetadata);
            // Plan-wide flags are added to the file's own, then the InvalidStates flags are
            // removed. For example, a file with NotNecessary in a plan with RequestConflict ends
            // with both, minus any flags InvalidStates covers.
            plan.Excuses = (plan.Excuses | this.Excuses) & ~PlanExcuseType.InvalidStates;
            Log.LogDebug("File {fileID} calculated with Excuses:{fileExcuses} Loader:{hasLoader}", fileID, plan.Excuses, plan.Loader != null);
            return plan;
        }

        /// <summary>
        /// Subclasses build the SA bus provisioning file, typically from SABusProvisioningPackager
        /// and SabpCache.
        /// </summary>
        internal abstract Task<FileObjectContainer> ExecuteCafSABusProvisioningStrategy(DeviceInfoPushFile pushData, CancellationToken cancellationToken);

        /// <summary>
        /// Passed to the packager created in AddCaf so it can create its own loggers.
        /// </summary>
        protected readonly ILoggerFactory LogFactory;
        protected readonly ILogger Log;
        /// <summary>
        /// Supplies the firmware and wireless firmware file preferences that the image strategies
        /// apply.
        /// </summary>
        protected readonly LoadPlannerOptions Options;
        /// <summary>
        /// Package cache used for device info, image, radio image and language lookups.
        /// </summary>
        protected readonly IControlDataCache MyPackageData;
        protected readonly ILicenseSource LicenseSource;

        /// <summary>
        /// A store of the packages only required to calculate and SA bus provision this device from a caf, if relevant.
        /// </summary>
        internal readonly SABusProvisioningCache SabpCache = null;

        /// <summary>
        /// The Model and Instructions that will be provided to the device if it is downloadable and is having SA Bus provisioning data sent to it.
        /// </summary>
        protected ProvisioningPackager SABusProvisioningPackager = null;

        /// <summary>
        /// ThrowIfPlanned reads this flag; once it is true, adding files or CAFs and changing
        /// options throws.
        /// </summary>
        protected bool Frozen = false;
    }
}
