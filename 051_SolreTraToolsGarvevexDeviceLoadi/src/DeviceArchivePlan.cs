/*
 * Tracks, for one remote device, which files are to be read and what is to be done with each once
 * it arrives. CalculateDevice has to run first: it fetches controller information over the bus,
 * checks the model, ACS version and status, looks up device information in the control data cache
 * and checks the "download" capability against the license source, adding a reason to Excuses at
 * each failure. RequestFile and RequestCaf then register callbacks under file OIDs in a dictionary
 * of DeviceArchivePlanFile entries. MakeReadJob turns that dictionary's keys into one read job.
 * ProcessCallbacks later receives each read file, decompresses it when the device information
 * marks it GZip, and runs its internal callbacks before its external ones.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.LoadingConversions;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Licensing;
using Bus = SolreTra.Tools.Switchboard.Bus;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System.Threading;

using System.IO.Compression;

using static SolreTra.Tools.Garvevex.LoadingConversions.LoadingConversions;
//NOTE: The plan has the responsibility to corral and manage its own memory
//      Streams are maintained by the plan until it is garbage collected once the execute callbacks
//      are called. The file planning/archive plan node manages its own list and the device 
//      plan node will not keep a full context at any time.    

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    /// <summary>
    /// The plan for archiving a specific device and the various files that device plans to support.
    /// </summary>
    public class DeviceArchivePlan
    {
        #region members

        /// <summary>
        /// Set by RequestCaf so that a second CAF request on the same plan is refused.
        /// </summary>
        private bool CafRequested = false;


        /// <summary>
        /// One entry per file OID, however many callbacks ask for that file; the keys become the
        /// file list of the read job built by MakeReadJob.
        /// </summary>
        private Dictionary<FileOid, DeviceArchivePlanFile> _FilePlans;

        /// <summary>
        /// CalculateDevice assigns this even when the device read fails, using a placeholder built
        /// with null. The feature below is assigned only once controller information passes its
        /// checks, so guards test both fields.
        /// </summary>
        private ControllerInformation? _ControllerInformation = null;
        private DeviceInfoFeature? _DeviceInfoFeature = null;

        /// <summary>
        /// The device this plan covers.
        /// </summary>
        public RemoteFieldDevice Device { get; }
        
        /// <summary>
        /// This lists why this PACKAGE is not being included in this run.
        /// </summary>
        public PlanExcuseType Excuses { get; protected set; }

        private readonly Bus Bus;
        private readonly ILoggerFactory LogFactory;
        private readonly ILogger Log;
        private readonly IControlDataCache MyPackageData;

        private readonly ILicenseSource LicenseSource;
        private readonly string ExpectedModelName;

        #endregion
        #region delegates

        /// <summary>
        /// Delegate for the callback to do post archive file work against.
        /// </summary>
        /// <param name="fileOid"></param>
        /// <param name="fileStream"></param>
        public delegate void FileArchivedCallback(RemoteFieldDevice device, FileOid file, Stream fileStream);

        /// <summary>
        /// Delegate for the callback to do post archive file work against.
        /// </summary>
        /// <param name="caf"></param>
        public delegate void CafArchivedCallback(RemoteFieldDevice device, Caf caf);

        #endregion
        #region properties

        /// <summary>
        /// The files that are known to be eligible for collection for the device supplied.
        /// </summary>
        /// <exception cref="InvalidOperationException"></exception>
        public IReadOnlyDictionary<uint, DeviceInfoPullFile> ValidArchiveFiles 
        {
            get 
            {
                // Before CalculateDevice reaches the data cache lookup, at least one of these is
                // null and the property throws rather than returning an empty set.
                if (_ControllerInformation == null || _DeviceInfoFeature == null)
                    throw new InvalidOperationException("You must successfully Calculate the device before this will be known.");
                
                if (_DeviceInfoFeature.PullFiles == null)
                    throw new InvalidOperationException("Valid pull files for the device are not defined.");

                return _DeviceInfoFeature.PullFiles;
            }
        }
        #endregion
        #region constructors

        /// <summary>
        /// Constructs a new plan.
        /// </summary>
        /// <param name="bus"></param>
        /// <param name="device"></param>
        /// <param name="dataCache"></param>
        /// <param name="licenseSource"></param>
        /// <param name="logFactory"></param>
        /// <param name="expectedModelName"></param>
        /// <exception cref="ArgumentNullException"></exception>
        internal DeviceArchivePlan(Bus bus, RemoteFieldDevice device, IControlDataCache dataCache, ILicenseSource licenseSource, ILoggerFactory logFactory, string expectedModelName)
        {
            Bus = bus ?? throw new ArgumentNullException(nameof(bus));
            Device = device ?? throw new ArgumentNullException(nameof(device));
            MyPackageData = dataCache ?? throw new ArgumentNullException(nameof(dataCache));
            LicenseSource = licenseSource ?? throw new ArgumentNullException(nameof(licenseSource));
            LogFactory = logFactory ?? throw new ArgumentNullException(nameof(logFactory));
            Log = logFactory.CreateLogger<DevicePlanBase>();
            _FilePlans = new Dictionary<FileOid, DeviceArchivePlanFile>();
            ExpectedModelName = expectedModelName;
        }

        #endregion
        #region methods

        /// <summary>
        /// Calculates device components and other related information.
        /// </summary>
        /// <param name="cancellationToken"></param>
        /// <returns>True for successful determination, false otherwise. Not go indicates controller information and device information could not be found and this plan can likely be discared.</returns>
        public async Task<bool> CalculateDevice(CancellationToken cancellationToken)
        {
            #region controller information validity check
    
            // The three exception types listed all end the same way: a placeholder controller
            // record, DeviceReadError added to Excuses, and a false result. Any other exception
            // propagates to the caller.
            try
            {
                _ControllerInformation = await Bus.Submit(new GetControllerInformation(Device), cancellationToken);
            }
            catch (CommandFailedException ce)
            {
                Log.LogInformation("Device was not available (code {code})", ce.ErrorCode);
                _ControllerInformation = new ControllerInformation(Device, null);
                Excuses |= PlanExcuseType.DeviceReadError;
                return false;
            }
            catch (ReadFailedException re)
            {
                Log.LogInformation("Device was not available (code {code})", re.ErrorCode);
                _ControllerInformation = new ControllerInformation(Device, null);
                Excuses |= PlanExcuseType.DeviceReadError;
                return false;
            }
            catch(UnexpectedDataException ue)
            {
                Log.LogInformation(ue, "Device returned unusable data");
                _ControllerInformation = new ControllerInformation(Device, null);
                Excuses |= PlanExcuseType.DeviceReadError;
                return false;
            }

            // A reply that arrives without error can still be unusable. A missing model name or
            // ACS version, or an unknown system status, counts as a read error.
            if (_ControllerInformation.ModelName == null || _ControllerInformation.AcsVersion == null || _ControllerInformation.SystemStatus == JalberioSystemStatus.Unknown)
            {
                Log.LogWarning("Got unusable controller information for archive operations.");
                Excuses |= PlanExcuseType.DeviceReadError;
                return false;
            }

            // String inequality here is ordinal and case sensitive, so "X" reported against an
            // expected "x" is a mismatch.
            if (_ControllerInformation.ModelName != ExpectedModelName)
            {
                Log.LogInformation("Device was not the model expected (device was model {model}, expected {expectedModel})", _ControllerInformation.ModelName, ExpectedModelName);
                Excuses |= PlanExcuseType.ModelNameMismatch;
                return false;
            }

            #endregion controller information validity check
            
            // AcsVersion.Value cannot throw here because the null case returned false at the
            // earlier check.
            DeviceIdentifier deviceId = new DeviceIdentifier(_ControllerInformation.ModelName, _ControllerInformation.AcsVersion.Value);
            _DeviceInfoFeature = MyPackageData.GetLatestDeviceInfoAtVersion(deviceId);
            
            if (_DeviceInfoFeature == null)
            {
                Log.LogInformation("No device information found for device {modelName} at ACS version {acs}.", _ControllerInformation.ModelName, _ControllerInformation.AcsVersion.Value);
                Excuses |= PlanExcuseType.NoPackageForCurrentDeviceVersion;
                 return false;
            }
            
            #region license validity check

            // CheckCapability returns a task, and reading Result blocks this method until the
            // license check completes.
            var automaticDownloadLicenseTask = _DeviceInfoFeature.CheckCapability("download", LicenseSource);

            // Only LicenseState.Licensed passes. Every other state adds LicenseRequirementMiss and
            // returns false.
            if (automaticDownloadLicenseTask.Result != LicenseState.Licensed)
            {
                Log.LogInformation("Device {modelName} at ACS version {acs} not licensed for archive.", _ControllerInformation.ModelName, _ControllerInformation.AcsVersion.Value);
                Excuses |= PlanExcuseType.LicenseRequirementMiss;
                return false;
            }

            #endregion license validity check
            return true;
        }

        /// <summary>
        /// Adds a caller callback for a file; calling it again for the same file adds another
        /// callback to the same file plan rather than a second read. The file must appear in the
        /// device's PullFiles, whose keys are the numeric FileOid values.
        /// </summary>
        public void RequestFile(FileOid fileId, FileArchivedCallback callback)
        {
            if (_ControllerInformation == null || _DeviceInfoFeature == null)
                throw new InvalidOperationException("You must successfully Calculate the device before requesting any files.");

             if (callback == null)
                throw new ArgumentNullException("You must provide an action to do with the requested file: " + fileId.ToString());

            DeviceInfoPullFile? filePullInfo;
            // The cast to UInt32 matches the uint keys of PullFiles. An OID the device information
            // does not list throws instead of being queued.
            if (_DeviceInfoFeature.PullFiles.TryGetValue((UInt32)fileId, out filePullInfo))
            {
                DeviceArchivePlanFile planFile = GetOrMakeFilePlan(fileId);
                planFile.AddArchivedCallback(callback);
                return;
            }
            else
                throw new InvalidOperationException("The requested file (" + fileId.ToString() + ") is not valid for the device (" + _ControllerInformation.ModelName + ").");
        }
        
        /// <summary>
        /// Builds a CAF from the Moi, PssStatic and PssDynamic files of this device. It registers
        /// one shared internal callback on all three files, and that callback hands the assembled
        /// CAF to the caller once every part has arrived.
        /// </summary>
        public void RequestCaf(PackageManager packageManager, CafArchivedCallback callback)
        {            
            if (_ControllerInformation == null || _DeviceInfoFeature == null)
                throw new InvalidOperationException("You must successfully Calculate the device before requesting a CAF.");

            if (packageManager == null)
                throw new ArgumentNullException("You must provide a package manager with which to construct the CAF.");

            if (callback == null)
                throw new ArgumentNullException("You must provide an action to do with the requested CAF.");

            if (CafRequested)
                throw new InvalidOperationException("The CAF for this device was already requested.");

            // The device information has to allow the CAF workflow, and the DMCS version has to be
            // present because AssembleArchivedCaf uses it for the class data lookup.
            if (_DeviceInfoFeature.SupportsCafWorkflow == false)
                throw new InvalidOperationException("The device does not support the CAF workflow.");

            if (_ControllerInformation.DmcsVersion == null)
                throw new InvalidOperationException("The device did not report a DMCS version, so a CAF cannot be assembled.");

            CafRequested = true;
            // These locals are captured by the closure below, so all three file deliveries fill in
            // the same set of buffers.
            MemoryStream? moiStream = null;
            MemoryStream? staticStream = null;
            MemoryStream? dynamicStream = null;

            FileArchivedCallback myFileCallback = (RemoteFieldDevice device, FileOid file, Stream fileStream) => 
            {
                Log.LogInformation("Internal callback for {device} | {file}", device.ToString(), file.ToString());
                // The incoming stream is rewound and copied whole into a new buffer, so the CAF
                // parts are kept apart from the stream that is passed on to the other callbacks.
                MemoryStream ms = new MemoryStream();
                fileStream.Position = 0; //Ensure we start at the front
                fileStream.CopyTo(ms); //Synch copy into the stream
                
                //In CAF Order
                switch(file)
                {
                    // Only the three CAF files are expected here; any other OID is copied and then
                    // ignored.
                    case FileOid.Moi:
                        moiStream = ms;
                        break;
                    case FileOid.PssStatic:
                        staticStream = ms;
                        break;
                    case FileOid.PssDynamic:
                        dynamicStream = ms;
                        break;
                }

                // Assembly runs on whichever delivery fills the last empty slot, whatever the
                // arrival order. For example, if PssStatic, PssDynamic and then Moi arrive, the
                // Moi call builds the CAF and invokes the caller's callback.
                if (moiStream != null && staticStream != null && dynamicStream != null)
                {
                    Caf assembledCaf = AssembleArchivedCaf(packageManager, moiStream, staticStream, dynamicStream);
                    callback(Device, assembledCaf);
                }
            };

            // Registered as internal callbacks, so for each of these files they run before any
            // callback added through RequestFile.
            InternalRequestFile(FileOid.Moi, myFileCallback);
            InternalRequestFile(FileOid.PssStatic, myFileCallback);
            InternalRequestFile(FileOid.PssDynamic, myFileCallback);
        }

        /// <summary>
        /// Looks up class data for the device's DMCS and ACS versions, converts the three buffered
        /// streams into a CAF with ArchiveToCaf, and logs how long that took.
        /// </summary>
        internal Caf AssembleArchivedCaf(PackageManager packageManager, Stream moiStream, Stream staticStream, Stream dynamicStream)
        {
            Log.LogInformation("Assembling a CAF for {device}...", Device);

            DateTime cafStart = DateTime.Now;

            // The DMCS version is dereferenced with .Value without a check here; RequestCaf
            // refuses a device that did not report one.
            Classes.Classes classData = MyPackageData.GetClassData(_ControllerInformation!.DmcsVersion.Value, _ControllerInformation.AcsVersion.Value);
            // ArchiveToCaf comes from the static import of LoadingConversions.
            Caf assembledCaf = ArchiveToCaf(Device, moiStream, staticStream, dynamicStream, classData, packageManager, LogFactory);
            
            Log.LogInformation("Assembled a CAF for {device} in {time}.", Device, DateTime.Now - cafStart);

            return assembledCaf;
        }

        /// <summary>
        /// Has the same checks as RequestFile, but stores the callback in the internal list so that
        /// it runs ahead of caller callbacks.
        /// </summary>
        internal void InternalRequestFile(FileOid fileId, FileArchivedCallback callback)
        {
            if (_ControllerInformation == null || _DeviceInfoFeature == null)
                throw new InvalidOperationException("You must successfully Calculate the device before requesting any files.");

            if (callback == null)
                throw new ArgumentNullException("You must provide an action to do with the requested file: " + fileId.ToString());

            DeviceInfoPullFile? filePullInfo;
            if (_DeviceInfoFeature.PullFiles.TryGetValue((UInt32)fileId, out filePullInfo))
            {
                DeviceArchivePlanFile planFile = GetOrMakeFilePlan(fileId);
                planFile.AddInternalCallback(callback);
                return;
            }
            else
                throw new InvalidOperationException("The requested file (" + fileId.ToString() + ") is not valid for the device (" + _ControllerInformation.ModelName + ").");
        }

        /// <summary>
        /// Creates the entry on the first request for a file. Later requests for the same OID get
        /// the existing entry, so each file is read once.
        /// </summary>
        private DeviceArchivePlanFile GetOrMakeFilePlan(FileOid fileId)
        {
            DeviceArchivePlanFile f;
            if (!_FilePlans.TryGetValue(fileId, out f))
            {
                f = new DeviceArchivePlanFile(fileId);
                _FilePlans.Add(fileId, f);
            }

            return f;
        }

        /// <summary>
        /// Called by ArchivePlanner.ExecutePlan for every added plan. A plan whose CalculateDevice
        /// never reached the data cache lookup throws here and stops the whole execution.
        /// </summary>
        internal DownloadManagerJob MakeReadJob()
        {
            if (_ControllerInformation == null || _ControllerInformation.ModelName == null || _DeviceInfoFeature == null)
                throw new InvalidOperationException("The device was not successfully calculated before attempting to execute the plan.");

            return new DownloadManagerReadJob(_ControllerInformation.ModelName, Device,  _FilePlans.Keys);
        }

        /// <summary>
        /// Invoked from the planner's file-complete callback. Both dictionary indexers assume the
        /// OID was requested through this plan; an unknown OID throws KeyNotFoundException.
        /// </summary>
        internal void ProcessCallbacks(FileOid fileOid, Stream fileStream)
        {
            if (_DeviceInfoFeature!.PullFiles[(UInt32)fileOid].Compression == FileCompression.GZip)
            {
                Log.LogInformation("{file} on {device} is GZipped. Decompressing...", fileOid.ToString(), Device.ToString());

                //Copy it over before operation
                fileStream.Position = 0;
                // Passing true for leaveOpen keeps the source stream open if the GZip wrapper is
                // closed.
                GZipStream decompressSource = new GZipStream(fileStream, CompressionMode.Decompress, true);

                // The whole decompressed file is held in memory before any callback runs.
                MemoryStream ms = new MemoryStream();
                decompressSource.CopyTo(ms);

                // Rewinding after the copy lets the first callback read from the start of the
                // decompressed data.
                ms.Position = 0; //Scores immediate file callbacks
                _FilePlans[fileOid].ProcessCallbacks(Device, ms);
            } 
            else
                _FilePlans[fileOid].ProcessCallbacks(Device, fileStream);
        }
        
        #endregion
    }

    /// <summary>
    /// Holds the callbacks registered for one file OID of one device plan and runs them when the
    /// file's data arrives.
    /// </summary>
    internal class DeviceArchivePlanFile
    {
        #region constructors

        internal DeviceArchivePlanFile(FileOid fileId)
        {
            FileID = fileId;
        }

        #endregion

        #region props

        public FileOid FileID { get; internal set; }
        
        /// <summary>
        /// Callbacks added through RequestFile.
        /// </summary>
        internal List<DeviceArchivePlan.FileArchivedCallback> _Callbacks = new List<DeviceArchivePlan.FileArchivedCallback>();
        /// <summary>
        /// Callbacks added by the plan itself, for example the CAF assembly callback.
        /// </summary>
        internal List<DeviceArchivePlan.FileArchivedCallback> _InternalCallbacks = new List<DeviceArchivePlan.FileArchivedCallback>();
        #endregion

        public void AddArchivedCallback(DeviceArchivePlan.FileArchivedCallback callback)
        {
            _Callbacks.Add(callback);
        }

        internal void AddInternalCallback(DeviceArchivePlan.FileArchivedCallback callback)
        {
            _InternalCallbacks.Add(callback);
        }

        #region methods

        /// <summary>
        /// Internal callbacks run first, then external ones, in the order they were added. Every
        /// callback gets the same stream object, and its position is not reset between calls.
        /// </summary>
        internal void ProcessCallbacks(RemoteFieldDevice device, Stream fileStream)
        {
            foreach(var callback in _InternalCallbacks)
                callback(device, FileID, fileStream);

            foreach(var callback in _Callbacks)
                callback(device, FileID, fileStream);
        }

        #endregion
    }
}
