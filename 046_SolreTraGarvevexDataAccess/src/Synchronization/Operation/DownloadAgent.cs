/*
 * Runs one device download at a time. PerformOperation turns the first active command's operation
 * into one or two queued tasks, and ExecuteNextTask starts the next one through Download. Download
 * resolves a source stream from one of several places: a cached package, a generated object file,
 * merged radio-code packages, or a per-file map for background transfers. StartDownloadSession
 * then announces the transfer to the site device, and its reply supplies the load manager
 * reference, session id and block size. TransferFile wraps the stream in an AgentFileSystem, and
 * every TransferBlock call sends the block at blockNumber and advances it when acknowledged. The
 * fields fileStream, fileSystem, blockNumber, transferSize and backgroundStrategy carry this state
 * between calls, so the order stream, session, file system, blocks must hold.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.Garvevex.DataAccess.DataAccessSupport;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;
using SolreTra.Garvevex.DataAccess.Package;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.DataAccess.Resource;
using SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.Garvevex.DataAccess.Synchronization.Validation;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.Communication;
using System.Collections;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Operation
{
    /// <summary>
    /// Each instance keeps the state of its current download task in fields, so a task must finish
    /// or fail before ExecuteNextTask starts another.
    /// </summary>
    internal class DownloadAgent : CommandHandler

    {
        /// <summary>
        /// Source name passed to every AgentLog call made by this class.
        /// </summary>
        private const string ClassName = "DownloadAgent";
        /// <summary>
        /// Current task. It selects the resource strategy and file filter, and its ushort value is
        /// sent as the download operation type when the session starts.
        /// </summary>
        private DownloadType downloadType;
        /// <summary>
        /// Block size reported by the device when the session starts. It is handed to
        /// AgentFileSystem, and a block shorter than it marks the last block of the file.
        /// </summary>
        private ulong transferSize;
        /// <summary>
        /// Created by TransferFile over fileStream. It is closed on the last block, on any block
        /// error, or by CleanUp.
        /// </summary>
        private AgentFileSystem fileSystem;
        /// <summary>
        /// Zero-based index of the next block to send. It is reset for each task and each
        /// background file, and only an acknowledged block moves it forward.
        /// </summary>
        private uint blockNumber;
        /// <summary>
        /// Starts as Stream.Null, whose Length is 0, until Download or TransferNextFile assigns a
        /// real source.
        /// </summary>
        private Stream fileStream = Stream.Null;
        /// <summary>
        /// Target of the session start request. It is the connection's own address, with an item
        /// reference chosen by connection type. Connection types not listed in the constructor keep
        /// the reference as returned.
        /// </summary>
        private readonly DataReference siteDeviceReference;
        /// <summary>
        /// CAF file named by AppParams.FileName, loaded lazily once. Product code lookup, object
        /// file generation, the provisioning package and the DMCS/ACS versions all read it.
        /// </summary>
        private CafFile moiGenerator;
        private readonly TaskList downloadTaskList;
        /// <summary>
        /// Maps each background file id string to a stream. It is assigned only for Background
        /// downloads and is read again by the session request and by TransferNextFile.
        /// </summary>
        private IResourceLoadStrategy backgroundStrategy;
        /// <summary>
        /// Position in FilesToTransfer of the background file now being sent. It is 0 for the first
        /// file and is pre-incremented by TransferNextFile.
        /// </summary>
        private int currentBackgroundFileIndex;
        /// <summary>
        /// Per-download working directory, created on first request and then reused by the later
        /// calls.
        /// </summary>
        private string downloadTemporaryPath;

        internal void ExecuteNextTask()
        {
            // Undefined is the marker for no further task, in which case nothing is started.
            DownloadType task;
            if ((task = downloadTaskList.GetNextTask()) != DownloadType.Undefined)
            {
                // Resetting the block counter before Download makes every task begin at block 0,
                // even if the previous task stopped part way.
                this.blockNumber = 0;
                this.downloadType = task;
                Download();
            }
        }

        internal ushort GetCurrentTaskIndex
        {
            get
            {
                return downloadTaskList.GetCurrentTaskIndex;
            }
        }

        internal ushort GetTasksCount
        {
            get
            {
                return downloadTaskList.GetTasksCount;
            }
        }

        internal bool TaskPending
        {
            get
            {
                // Compares the task list's position with its size. For example, index 1 of 2 gives
                // true and index 2 of 2 gives false.
                return GetCurrentTaskIndex < GetTasksCount;
            }
        }

        internal DownloadAgent(CommandManagement.Command[] activeCommands, DataReference loadManagerReference)
            : base(activeCommands, loadManagerReference)
        {
            // Wraps the connection's address so that only the item reference below changes for
            // download requests.
            siteDeviceReference = new FullyQualifiedReference(ConnectionAgent.Instance.GetAddressReference());

            switch (ConnectionAgent.Instance.ConnectionType)
            {
                case CommunicationType.BTCVT:
                    ((FullyQualifiedReference)siteDeviceReference).ItemReference = "Bluetooth DL.DownloadManager";
                    break;
                case CommunicationType.BACNETIP:
                    ((FullyQualifiedReference)siteDeviceReference).ItemReference = "BacnetIP DL.DownloadManager";
                    break;
                case CommunicationType.ZIGBEE:
                    ((FullyQualifiedReference)siteDeviceReference).ItemReference = "Zigbee DL.DownloadManager";
                    break;
            }

            // Starts empty; PerformOperation adds the tasks.
            downloadTaskList = new TaskList();
        }

        /// <summary>
        /// Closes any open file system when the agent is collected without CleanUp having run.
        /// </summary>
        ~DownloadAgent()
        {
            CleanUp();
        }

        /// <summary>
        /// Sends one block of the current file and returns. The caller must call it once per block.
        /// A null block from DataBlock means there is nothing left, so only the file system is
        /// closed.
        /// </summary>
        internal void TransferBlock()
        {
            MemoryStream dataBlock = fileSystem.DataBlock((int)blockNumber);

            if (dataBlock != null)
            {
                try
                {
                    AgentLog.WriteInfo(ClassName, "TransferBlock", string.Format(System.Globalization.CultureInfo.CurrentUICulture, AgentString.Get("Trace0063"), blockNumber, dataBlock.Length));

                    AgentLog.WriteInfo(ClassName, "TransferBlock", deviceIdentifier);

                    // DOWNLOAD_NEXT_BLOCK carries a single parameter whose value is a list:
                    // session id, the block as Base64 text, then its byte length as a uint.
                    DataTypes.Command dlCommand = new DataTypes.Command();
                    dlCommand.ID = (ushort)Constants.SynchronizeCommand.DOWNLOAD_NEXT_BLOCK;
                    GarvevexList paramListblock = new GarvevexList();
                    paramListblock.Add(sessionId); //sessionId
                    paramListblock.Add(Convert.ToBase64String(dataBlock.ToArray()));
                    paramListblock.Add(Convert.ToUInt32(dataBlock.Length));
                    CommandParameter[] dlAppParamBlock = new CommandParameter[1];
                    dlAppParamBlock[0] = new CommandParameter();
                    dlAppParamBlock[0].Value = paramListblock;
                    dlCommand.Parameters = dlAppParamBlock;

                    // Goes to loadManagerReference, which StartDownloadSession replaced with the
                    // reference returned by the device, and waits up to 120 seconds.
                    object response = RequestQueue.Instance.CreateRequest(FunctionId.Synchronize, this.loadManagerReference, new object[] { dlCommand }, TimeSpan.FromSeconds(120));

                    DataTypes.Command commandResponse = response as DataTypes.Command;
                    // Only a Command reply counts as acceptance and moves blockNumber on. A
                    // successful StatusResult leaves it unchanged, so the next call resends the
                    // same block.
                    if (commandResponse != null)
                    {
                        processCommandResponse(commandResponse);

                        AgentLog.WriteTrace(ClassName, "TransferBlock", string.Format(System.Globalization.CultureInfo.CurrentUICulture, AgentString.Get("Trace0064"), blockNumber));
                        AgentLog.WriteInfo(ClassName, "TransferBlock", deviceIdentifier);

                        blockNumber++;
                    }
                    else if (response is StatusResult)
                    {
                        StatusResult statusResult = response as StatusResult;
                        // A non-success status becomes an AgentException carrying that code, and
                        // the catch below handles it like any other failure.
                        if (statusResult.Code != Status.Success)
                        {
                            string Description = statusResult.Code.ToString();
                            throw new AgentException(statusResult.Code, Description);
                        }
                    }
                }
                catch (Exception e)
                {
                    // On any failure the file system is closed first, then the error is logged
                    // with block number and device and rethrown with just the original message.
                    fileSystem.Close();
                    string error = string.Format(System.Globalization.CultureInfo.CurrentUICulture, "Error transferring block number {0} for device {1}. Additional Info {2}", blockNumber, deviceIdentifier, e.Message);
                    AgentLog.WriteError(ClassName, "TransferBlock", error);
                    throw new AgentException(e.Message);
                }
                finally
                {
                    // Runs on success and on failure. For example, with a transferSize of 512 a
                    // 200-byte block is the last one and the file system is closed. A full
                    // 512-byte block leaves it open, and the else branch closes it once DataBlock
                    // returns null.
                    if ((ulong)dataBlock.Length < transferSize)
                    {
                        fileSystem.Close();
                    }
                }
            }
            else
            {
                fileSystem.Close();
            }
        }

        /// <summary>
        /// Closes the file system only if TransferFile ever created one.
        /// </summary>
        internal override void CleanUp()
        {
            if (fileSystem != null)
            {
                fileSystem.Close();
            }
        }

        /// <summary>
        /// Queues tasks from the operation of the first active command only, then starts the first
        /// task. Operations not listed queue nothing.
        /// </summary>
        protected override void PerformOperation()
        {
            switch (activeCommands[0].Operation)
            {
                case OperationType.TransferMainCodeToDevice:
                    downloadTaskList.AddTask(DownloadType.MainCodeAndDeleteApplication);
                    break;
                case OperationType.TransferBootCodeToDevice:
                    downloadTaskList.AddTask(DownloadType.BootCode);
                    break;
                case OperationType.TransferApplicationToDevice:
                    downloadTaskList.AddTask(DownloadType.Objects);
                    break;
                case OperationType.TransferMainAndRadioCodeToDevice:
                case OperationType.SimultaneousMainAndRadioTransferToDevice:
                case OperationType.SeededMainAndRadioTransferToDevice:
                    // The ZigBeeCode setting limits combined loads. A value of "radio" skips main
                    // code, "main" skips radio code, and any other value queues main code first,
                    // then radio code.
                    if (Configuration.ZigBeeCode != "radio")
                    {
                        downloadTaskList.AddTask(DownloadType.MainCodeAndDeleteApplication);
                    }
                    if (Configuration.ZigBeeCode != "main")
                    {
                        downloadTaskList.AddTask(DownloadType.RadioCode);
                    }
                    break;
                case OperationType.TransferRadioCodeToDevice:
                    downloadTaskList.AddTask(DownloadType.RadioCode);
                    break;
                case OperationType.TransferToDeviceInBackground:
                    downloadTaskList.AddTask(DownloadType.Background);
                    break;
            }

            // Failures escaping the first task are logged here rather than rethrown to the caller.
            try
            {
                ExecuteNextTask();
            }
            catch (Exception e)
            {
                AgentLog.WriteError(ClassName, "PerformOperation", e.ToString());
            }
        }

        /// <summary>
        /// Moves to the following background file within the same session. No new session starts,
        /// so the transferSize from the first handshake still applies, and the session request
        /// already listed every file id with its length.
        /// </summary>
        internal void TransferNextFile()
        {
            currentBackgroundFileIndex++;
            var nextFile = (GarvevexBACoid)activeCommands[0].AppParams.FilesToTransfer[currentBackgroundFileIndex];
            // Looks up the stream by the file id's string form, the same key used when
            // backgroundStrategy was built.
            fileStream = backgroundStrategy.GetStream(nextFile.ToString());
            blockNumber = 0;
            TransferFile();
            TransferBlock();
        }

        #region Download Methods

        /// <summary>
        /// Method to Start Download session
        /// </summary>
        private void Download()
        {
            // Prepares the source stream, opens the session and builds the file system, leaving
            // block sending to TransferBlock. Any failure goes to handleFailure instead of
            // propagating.
            try
            {
                // Every active command is marked as transferring before any file work, so status
                // shows progress even if preparation fails.
                updateAllCommands("State", CommandState.TransferringToDevice);
                updateAllCommands("StatusMessage", AgentString.Get("InitDownload"));
                updateAllCommands("StatusEnumValue", LoadAction.InitDownload);

                // Locking on the type object means preparation and session start run one at a time
                // across every DownloadAgent in the process.
                lock (typeof(DownloadAgent))
                {
                    // A detached row has been removed from its table, so the task ends through
                    // handleFailure without contacting the device.
                    if (activeCommands[0].RowState == System.Data.DataRowState.Detached)
                    {
                        handleFailure("Command row is deleted, skipping download", false);
                    }
                    else
                    {

                        // Background transfers build a map for every requested file but open only
                        // the first; TransferNextFile opens the rest later.
                        if (downloadType == DownloadType.Background)
                        {
                            backgroundStrategy = GetResourceStrategyForBackgroundDownload(activeCommands[0].AppParams.FilesToTransfer);
                            currentBackgroundFileIndex = 0;
                            var firstFile = (GarvevexBACoid)activeCommands[0].AppParams.FilesToTransfer[0];
                            fileStream = backgroundStrategy.GetStream(firstFile.ToString());
                        }
                        else
                        {
                            // Only Objects downloads use a directory argument. With UseFdb the
                            // object file is generated into the temporary folder and its directory
                            // is used; otherwise the configured objects path is used. Other types
                            // pass an empty string that DetermineResourceStrategy ignores.
                            string alternateFileDirectory = string.Empty;
                            if (downloadType == DownloadType.Objects)
                            {
                                alternateFileDirectory = Configuration.UseFdb ? System.IO.Path.GetDirectoryName(GenerateObjectFile(GetDownloadTemporaryPath())) : Configuration.DownloadObjectsFilePath;
                            }

                            GetDownloadFiles(alternateFileDirectory);
                        }

                        // The session request reads fileStream.Length and backgroundStrategy, and
                        // TransferFile needs the transferSize returned by the session, so these
                        // two calls must follow the stream setup in this order.
                        StartDownloadSession();
                        TransferFile();
                    }
                }
            }
            catch (Exception e)
            {
                handleFailure(e, false);
            }
        }

        /// <summary>
        /// Loads the CAF only on first use. Later calls reuse it even if AppParams.FileName has
        /// changed since.
        /// </summary>
        private void InitializeMoiGenerator()
        {
            if (moiGenerator == null)
            {
                moiGenerator = new CafFile(activeCommands[0].AppParams.FileName);
                moiGenerator.ReadCaf();
            }
        }

        /// <summary>
        /// A product code of "*" means take it from the CAF; any other value is used as given.
        /// </summary>
        private string GetProductCode()
        {
            if (activeCommands[0].ProductCode == "*")
            {
                InitializeMoiGenerator();
                return moiGenerator.ProductCode;
            }
            else
            {
                return activeCommands[0].ProductCode;
            }
        }

        /// <summary>
        /// Writes provisioning.pkg into the given directory and returns its full path. The package
        /// holds the CAF's provisioning resources plus the targets derived from the MAC address,
        /// instance number and bus identifier type.
        /// </summary>
        private string GenerateRemotePackageFile(string directory, ushort macAddress, uint? deviceInstanceNumber, FcBusCommunicationIdentifierSet communicationType)
        {
            InitializeMoiGenerator();
            var cafResources = new SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility.DeviceInfo(1u)
            {
                DataRetrievalStrategy = new FileDataRetrievalStrategy(moiGenerator.CafDocument)
            }.GetProvisioningResources();
            var nonCafResources = DownloadRules.GetNonCafProvisioningTargets(macAddress, deviceInstanceNumber, communicationType);
            // Union drops entries that compare equal, so a target listed by both sources is
            // written once.
            var resources = cafResources.Union(nonCafResources).ToArray();
            var packagePath = Path.Combine(directory, "provisioning.pkg");

            using (var packageFile = new SEPackWrapper(packagePath))
            {
                foreach (var resource in resources)
                {
                    packageFile.AddFile(resource.GetProvisioningResource().Identifier, resource.GetStream());
                }
                packageFile.WriteIndex(GetProductCode() + "/0/0.0.0.0/TOC/pkg");
            }

            return packagePath;
        }

        private string GetDownloadTemporaryPath()
        {
            // Cached after the first success, so every file of one download shares a single
            // folder.
            if (downloadTemporaryPath != null) return downloadTemporaryPath;
            try
            {
                // The folder is named by instance number under BACoid addressing, otherwise by MAC
                // address. For example, MAC 12 gives "12" under DownloadObjectsFilePath.
                // CreateDirectory wipes any existing folder of that name first.
                if (activeCommands[0].AppParams.UseBACoidAddressing)
                {
                    downloadTemporaryPath = CreateDirectory(activeCommands[0].InstanceNumber.ToString());
                }
                else
                {
                    downloadTemporaryPath = CreateDirectory(activeCommands[0].MacAddress.ToString());
                }
            }
            catch (Exception ex)
            {
                // If the named folder cannot be prepared, a name such as "12-" followed by a new
                // GUID gives a fresh folder that cannot clash. A failure here propagates to the
                // caller.
                Trace.WriteLine(TraceLevel.Info, "Could not create desired temporary folder, falling back to GUID: " + ex.Message, ClassName, "GetDownloadTemporaryPath");
                downloadTemporaryPath = CreateDirectory(activeCommands[0].MacAddress + "-" + Guid.NewGuid());
            }
            return downloadTemporaryPath;
        }

        /// <summary>
        /// Converts the CAF, with the command's network and identity overrides, into a binary
        /// object file in binaryDirectory and returns its path. A device cache package for the
        /// product code must exist, and every failure is logged and rethrown as an AgentException
        /// with the same message.
        /// </summary>
        private string GenerateObjectFile(string binaryDirectory)
        {
            string tempMoiFile = "";

            string deviceId = activeCommands[0].DeviceGuid;
            try
            {
                updateAllCommands("StatusMessage", AgentString.Get("GetObjectFiles"));
                updateAllCommands("StatusEnumValue", LoadAction.GetObjectFiles);
                InitializeMoiGenerator();

                CommandManagement.Command command = activeCommands[0];
                ApplicationParameters parameters = command.AppParams;

                CafUpdates updates = new CafUpdates();

                updates.ControlSequenceEnabled = parameters.EnableLogic;

                updates.ComputerName = parameters.NewComputerName;
                updates.DhcpEnabled = parameters.NewDHCPEnabled;
                updates.IPAddress = parameters.NewIPAddress;
                updates.IPMask = parameters.NewIPMask;
                updates.IPRouterAddress = parameters.NewIPRouterAddress;
                updates.DomainName = parameters.NewDomainName;
                updates.DnsServerIpAddresses = parameters.NewDnsServerIpAddresses;
                updates.BbmdEnabled = parameters.NewBBMDEnabled;
                updates.BbmdAddressList = parameters.NewBBMDAddressList;

                var productCode = GetProductCode();

                var package = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCode(productCode);
                if (package == null)
                {
                    throw new AgentException(AgentString.Get("NoMetadataFound"));
                }

                // The instance id is written when BACoid addressing or CIF update is requested, or
                // when the product's bus identifies devices by instance number.
                if (activeCommands[0].AppParams.UseBACoidAddressing || parameters.UpdateCIF ||
                    package.DeviceData.FieldController.FcBusCommunicationIdentifier == FcBusCommunicationIdentifierSet.InstanceNumber)
                {
                    updates.DeviceInstanceId = command.InstanceNumber;
                }

                // CIF updates also carry MAC address, device name, model and both bus addresses
                // and baud rates taken from the command.
                if (parameters.UpdateCIF)
                {
                    updates.MacAddress = command.MacAddress;
                    updates.DeviceName = parameters.DeviceName;
                    updates.ModelName = command.ProductCode;

                    updates.FcbNetworkAddress = parameters.FCNetworkAddress;
                    updates.FcbBaudRate = parameters.FCBaudRate;

                    updates.SabNetworkAddress = parameters.SANetworkAddress;
                    updates.SabBaudRate = parameters.SABaudRate;
                }

                // ParameterFile is passed through to the conversion alongside the updates.
                tempMoiFile = moiGenerator.ConvertToBinary(updates, command.AppParams.ParameterFile, binaryDirectory);

                AgentLog.WriteInfo(ClassName, "GenerateObjectFile", string.Format(System.Globalization.CultureInfo.CurrentUICulture,
                    AgentString.Get("Trace0065"), deviceId));

                // After a successful conversion the wildcard product code is replaced by the
                // CAF's, so later reads such as the session's model name see the real code.
                if (activeCommands[0].ProductCode == "*")
                {
                    activeCommands[0].ProductCode = moiGenerator.ProductCode;
                }
            }
            catch (Exception ex)
            {
                AgentLog.WriteError(ClassName, "GenerateObjectFile", ex.Message);
                throw new AgentException(ex.Message);
            }

            return tempMoiFile;
        }

        /// <summary>
        /// Returns a fresh, empty folder under DownloadObjectsFilePath. An existing folder is
        /// deleted recursively, with one retry after 50 ms if the first delete throws; a second
        /// failure propagates.
        /// </summary>
        private static string CreateDirectory(string reference)
        {
            var path = Path.Combine(Configuration.DownloadObjectsFilePath, reference);
            if (Directory.Exists(path))
            {
                try
                {
                    Directory.Delete(path, true);
                }
                catch (Exception)
                {
                    System.Threading.Thread.Sleep(50);
                    Directory.Delete(path, true);
                }
                // Deletion can finish after Delete returns, so existence is polled up to 100 times
                // at 10 ms intervals, about one second, before recreating.
                for (int i = 0; i < 100 && Directory.Exists(path); ++i)
                    System.Threading.Thread.Sleep(10);
            }
            Directory.CreateDirectory(path);
            return path;
        }

        /// <summary>
        /// Builds a strategy that maps each requested file id's string form to a source strategy
        /// and resource name. Repeated ids overwrite earlier entries, and file kinds not handled
        /// below get no entry.
        /// </summary>
        private IResourceLoadStrategy GetResourceStrategyForBackgroundDownload(GarvevexListOf fileIds)
        {
            updateAllCommands("StatusMessage", AgentString.Get("GetDownloadFiles"));
            updateAllCommands("StatusEnumValue", LoadAction.GetDownloadFiles);

            var productCode = activeCommands[0].ProductCode;
            var deviceVersion = activeCommands[0].AppParams.DeviceVersion;
            var deviceFamily = activeCommands[0].AppParams.DeviceFamily;
            var pairs = new Dictionary<string, Tuple<IResourceLoadStrategy, string>>();

            // The enumeration inside this loop is not guarded, so an exception from any case
            // except RemotePackage aborts the whole map.
            foreach (GarvevexBACoid fileId in fileIds)
            {
                var fileOid = fileId.ToFileOid();
                switch (fileOid)
                {
                    // Boot and main code come from the latest cached package matching product,
                    // family and version. The resource name is null when no resource in it
                    // matches.
                    case FileOid.BootCode:
                        var package = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCodeAndVersions(productCode, deviceFamily, deviceVersion);
                        if (package == null)
                        {
                            var errorMessage = AgentString.Get("Err0133");
                            AgentLog.WriteError(ClassName, "GetResourceStrategyForBackgroundDownload", errorMessage);
                            throw new AgentException(errorMessage);
                        }
                        var infoMessage = string.Format(AgentString.Get("FoundPackage"), package.ResourcePath);
                        AgentLog.WriteInfo(ClassName, "GetResourceStrategyForBackgroundDownload", infoMessage);
                        Trace.WriteLine(TraceLevel.Info, infoMessage, ClassName, "GetResourceStrategyForBackgroundDownload");
                        var resourceName = GetResourceForDownloadType(package.LoadStrategy, productCode, DownloadType.BootCode);
                        pairs[fileId.ToString()] = Tuple.Create(package.LoadStrategy, resourceName);
                        break;
                    case FileOid.MainCode:
                        var p = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCodeAndVersions(productCode, deviceFamily, deviceVersion);
                        if (p == null)
                        {
                            var errorMessage = AgentString.Get("Err0133");
                            AgentLog.WriteError(ClassName, "GetResourceStrategyForBackgroundDownload", errorMessage);
                            throw new AgentException(errorMessage);
                        }
                        var info = string.Format(AgentString.Get("FoundPackage"), p.ResourcePath);
                        AgentLog.WriteInfo(ClassName, "GetResourceStrategyForBackgroundDownload", info);
                        Trace.WriteLine(TraceLevel.Info, info, ClassName, "GetResourceStrategyForBackgroundDownload");
                        var r = GetResourceForDownloadType(p.LoadStrategy, productCode, DownloadType.MainCode);
                        pairs[fileId.ToString()] = Tuple.Create(p.LoadStrategy, r);
                        break;
                    // With UseFdb the object file is generated now; otherwise the configured path
                    // is split into directory and file name.
                    case FileOid.BackupMoi:
                        var tempMoiFile = Configuration.UseFdb ? GenerateObjectFile(GetDownloadTemporaryPath()) : Configuration.DownloadObjectsFilePath;
                        var tempMoiFilename = System.IO.Path.GetFileName(tempMoiFile);
                        IResourceLoadStrategy moiResourceStrategy = new DirectoryResourceLoadStrategy(System.IO.Path.GetDirectoryName(tempMoiFile));
                        pairs[fileId.ToString()] = Tuple.Create(moiResourceStrategy, tempMoiFilename);
                        break;
                    // The checkout file sits beside the CAF with its extension changed. For
                    // example, "x/site.caf" gives directory "x" and name "site.cvfile".
                    case FileOid.Checkout:
                        var statusFilename = System.IO.Path.GetFileName(System.IO.Path.ChangeExtension(activeCommands[0].AppParams.FileName, "cvfile"));
                        IResourceLoadStrategy statusResourceStrategy = new DirectoryResourceLoadStrategy(System.IO.Path.GetDirectoryName(activeCommands[0].AppParams.FileName));
                        pairs[fileId.ToString()] = Tuple.Create(statusResourceStrategy, statusFilename);
                        break;
                    // An empty FileName throws here, before any work. A failure while building the
                    // package is only logged and traced, and the loop continues without an entry
                    // for this id.
                    case FileOid.RemotePackage:
                        if (string.IsNullOrEmpty(activeCommands[0].AppParams.FileName))
                        {
                            var errorMessage = AgentString.Get("ProvisioningRequirementMissed");
                            AgentLog.WriteError(ClassName, "GetResourceStrategyForBackgroundDownload", errorMessage);
                            throw new AgentException(errorMessage);
                        }
                        AgentLog.WriteInfo(ClassName, "GetResourceStrategyForBackgroundDownload", AgentString.Get("PreparingProvisioningData"));
                        try
                        {
                            var provisioningPath = GetDownloadTemporaryPath();
                            IResourceLoadStrategy provisioningStrategy = new DirectoryResourceLoadStrategy(provisioningPath);
                            var packageFilename = GenerateRemotePackageFile(provisioningPath, activeCommands[0].MacAddress, activeCommands[0].InstanceNumber,
                               ConnectionAgent.Instance.DetermineFcBusCommunicationIdentifierForCurrentConnection(productCode));
                            pairs[fileId.ToString()] = Tuple.Create(provisioningStrategy, packageFilename);
                        }
                        catch (Exception ex)
                        {
                            var errorMessage = string.Format(AgentString.Get("ProvisioningFailure"), ex.GetType().Name + ": " + ex.Message);
                            AgentLog.WriteError(ClassName, "GetResourceStrategyForBackgroundDownload", errorMessage);
                            Trace.WriteLine(TraceLevel.Error, errorMessage, ClassName, "GetResourceStrategyForBackgroundDownload");
                        }
                        break;
                    // The full source path is stored as the resource name, with a strategy rooted
                    // at its directory.
                    case FileOid.NetworkPackage:
                        var sourcePackageFile = activeCommands[0].AppParams.FileName;
                        if (string.IsNullOrEmpty(sourcePackageFile))
                        {
                            var errorMessage = AgentString.Get("ProvisioningRequirementMissed");
                            AgentLog.WriteError(ClassName, "GetResourceStrategyForBackgroundDownload", errorMessage);
                            throw new AgentException(errorMessage);
                        }
                        IResourceLoadStrategy networkPackageResourceStrategy = new DirectoryResourceLoadStrategy(Path.GetDirectoryName(sourcePackageFile));
                        pairs[fileId.ToString()] = Tuple.Create(networkPackageResourceStrategy, sourcePackageFile);
                        break;
                    // The command's own radio prefix wins over a derived one, and a missing prefix
                    // throws LoadErr046.
                    case FileOid.RadioCode:
                        IResourceLoadStrategy radioResourceeStrategy = GetResourceStrategyForRadioCode();
                        var prefix = !string.IsNullOrEmpty(activeCommands[0].RadioCodePrefix)
                            ? activeCommands[0].RadioCodePrefix
                            : DetermineRadioCodePrefix(productCode, activeCommands[0].MacAddress);
                        if (string.IsNullOrEmpty(prefix))
                        {
                            var errorMessage = AgentString.Get("LoadErr046");
                            AgentLog.WriteError(ClassName, "FindFiles", errorMessage);
                            throw new AgentException(errorMessage);
                        }
                        // First throws if no radio resource starts with the prefix and the radio
                        // category.
                        var radioFileName = radioResourceeStrategy.GetAllResources()
                            .Where(resource => IsResourceForProduct(resource, prefix, DownloadType.RadioCode)).First();
                        pairs[fileId.ToString()] = Tuple.Create(radioResourceeStrategy, radioFileName);
                        break;
                }
            }

            // GetStream calls on the returned strategy are resolved through this map by file id
            // string.
            return new DelegatingResourceStrategy(pairs);
        }

        /// <summary>
        /// Merges every radio package into one strategy that keeps, for each resource key, the
        /// highest version found. For example, versions 2 and 3 of one key leave only 3.
        /// </summary>
        internal static IResourceLoadStrategy GetResourceStrategyForRadioCode()
        {
            var packages = CacheFactory.Instance.DeviceCache.GetPackages(PackageType.Radio);
            var resources = new Dictionary<string, DeviceResource>();

            foreach (var package in packages)
            {
                foreach (string resourceName in package.LoadStrategy.GetAllResources())
                {
                    var resource = DeviceResource.ParseVersionedResource(package.LoadStrategy, resourceName);
                    if (resource == null) continue;
                    var key = resource.Key;
                    // Names that do not parse as versioned resources were skipped above. An equal
                    // version keeps the resource found first.
                    if (!resources.ContainsKey(key) || resource.Version > resources[key].Version)
                    {
                        resources[key] = resource;
                    }
                }
            }

            // Entries are keyed by resource name, so callers pick a file by name and the map
            // supplies its package's strategy.
            var pairs = new Dictionary<string, Tuple<IResourceLoadStrategy, string>>(resources.Count);
            foreach (var resource in resources.Values)
            {
                pairs.Add(resource.Name, Tuple.Create(resource.LoadStrategy, resource.Name));
            }

            return new DelegatingResourceStrategy(pairs);
        }

        /// <summary>
        /// Opens the single file this task needs. No match fails with Err0133 and several matches
        /// fail with Err0142. Every error is rethrown with the Err0135 text prepended.
        /// </summary>
        private void GetDownloadFiles(string objectDirectory)
        {
            try
            {
                updateAllCommands("StatusMessage", AgentString.Get("GetDownloadFiles"));
                updateAllCommands("StatusEnumValue", LoadAction.GetDownloadFiles);

                var productCode = activeCommands[0].ProductCode;
                var deviceVersion = activeCommands[0].AppParams.DeviceVersion;
                var deviceFamily = activeCommands[0].AppParams.DeviceFamily;

                var loadStrategy = DetermineResourceStrategy(productCode, deviceFamily, deviceVersion, objectDirectory);
                var filesList = FindFiles(productCode, loadStrategy);
                var result = string.Empty;

                // filesList is a deferred query, so Count and First each enumerate the strategy's
                // resources again.
                int numberOfFiles = filesList.Count();
                if (numberOfFiles == 0)
                {
                    result = AgentString.Get("Err0133");
                }
                else if (numberOfFiles > 1)
                {
                    result = AgentString.Get("Err0142");
                }

                if (!string.IsNullOrEmpty(result))
                {
                    AgentLog.WriteError(ClassName, "GetDownloadFiles", result);
                    throw new AgentException(result);
                }

                // The stream is kept for the session request and TransferFile; it is not disposed
                // here.
                fileStream = loadStrategy.GetStream(filesList.First());
                result = string.Format(System.Globalization.CultureInfo.CurrentUICulture, "Download files for {0} successfully retrieved", deviceIdentifier);
                AgentLog.WriteInfo(ClassName, "GetDownloadFiles", result);
            }
            catch (Exception e)
            {
                string error = AgentString.Get("Err0135") + " " + e.Message;
                AgentLog.WriteError(ClassName, "GetDownloadFiles", error);
                throw new AgentException(error);
            }
        }

        /// <summary>
        /// Objects read from the given directory, boot and main code from the latest matching
        /// cached package, and radio code from all radio packages merged. Any other type yields
        /// null.
        /// </summary>
        private IResourceLoadStrategy DetermineResourceStrategy(string productCode, byte? deviceFamily, byte? deviceVersion, string objectDirectory)
        {
            IResourceLoadStrategy loadStrategy = null;
            switch (downloadType)
            {
                case DownloadType.Objects:
                    loadStrategy = new DirectoryResourceLoadStrategy(objectDirectory);
                    break;
                case DownloadType.BootCode:
                case DownloadType.MainCodeAndDeleteApplication:
                case DownloadType.MainCode:
                    var package = CacheFactory.Instance.DeviceCache.GetLatestPackageByProductCodeAndVersions(productCode, deviceFamily, deviceVersion);
                    if (package == null)
                    {
                        string error = AgentString.Get("Err0133");
                        AgentLog.WriteError(ClassName, "DetermineResourceStrategy", error);
                        throw new AgentException(error);
                    }
                    var message = string.Format(AgentString.Get("FoundPackage"), package.ResourcePath);
                    AgentLog.WriteInfo(ClassName, "DetermineResourceStrategy", message);
                    Trace.WriteLine(TraceLevel.Info, message, ClassName, "DetermineResourceStrategy");
                    loadStrategy = package.LoadStrategy;
                    break;
                case DownloadType.RadioCode:
                    loadStrategy = GetResourceStrategyForRadioCode();
                    break;
            }

            return loadStrategy;
        }

        /// <summary>
        /// Returns a lazy filter of resource names for the current task; GetDownloadFiles checks
        /// how many match.
        /// </summary>
        private IEnumerable<string> FindFiles(string productCode, IResourceLoadStrategy loadStrategy)
        {
            IEnumerable<string> fileNames = Enumerable.Empty<string>();
            switch (downloadType)
            {
                case DownloadType.Objects:
                    {
                        var fileExtension = ".moz";
                        // Object files default to ".moz". A product code containing IOM, PCX or
                        // XPM, matched case-sensitively, uses ".moi" instead.
                        if (productCode.Contains("IOM") || productCode.Contains("PCX") || productCode.Contains("XPM")) fileExtension = ".moi";
                        fileNames = loadStrategy.GetAllResources().Where(resource => resource.EndsWith(fileExtension));
                        break;
                    }
                case DownloadType.RadioCode:
                    {
                        // Radio files are matched by radio prefix instead of product code, with
                        // the same rule as in the background case.
                        var prefix = !string.IsNullOrEmpty(activeCommands[0].RadioCodePrefix)
                            ? activeCommands[0].RadioCodePrefix
                            : DetermineRadioCodePrefix(productCode, activeCommands[0].MacAddress);

                        if (string.IsNullOrEmpty(prefix))
                        {
                            var error = AgentString.Get("LoadErr046");
                            AgentLog.WriteError(ClassName, "FindFiles", error);
                            throw new AgentException(error);
                        }

                        fileNames = loadStrategy.GetAllResources().Where(resource => IsResourceForProduct(resource, prefix, this.downloadType));
                        var results = String.Join(" ", fileNames);
                        AgentLog.WriteTrace(ClassName, "FindFiles", "Radio code file: " + results);
                    }
                    break;
                default:
                    // Boot and main code match on product code and category; other types match
                    // nothing.
                    fileNames = loadStrategy.GetAllResources().Where(resource => IsResourceForProduct(resource, productCode, this.downloadType));
                    break;
            }

            return fileNames;
        }

        /// <summary>
        /// Returns the first resource matching the product and type, or null with a trace entry
        /// when none does.
        /// </summary>
        internal static string GetResourceForDownloadType(IResourceLoadStrategy strategy, string productCode, DownloadType downloadType)
        {
            var resourceNames = strategy.GetAllResources()
                .Where(resource => IsResourceForProduct(resource, productCode, downloadType));
            if (!resourceNames.Any())
            {
                AgentLog.WriteTrace(ClassName, "GetResourceForDownloadType", string.Format(AgentString.Get("PackageResourceNotFound"), productCode, downloadType));
                return null;
            }

            var resourceName = resourceNames.First();
            AgentLog.WriteTrace(ClassName, "GetResourceForDownloadType", string.Format(AgentString.Get("PackageResourceSelected"), productCode, downloadType, resourceName));

            return resourceName;
        }

        /// <summary>
        /// A resource matches when its name starts with the product code, a dot, the category and a
        /// dot, ignoring case. For example, "ab1.main.bin" matches product "AB1" for main code, but
        /// "xab1.main.bin" does not. Types other than boot, main and radio never match.
        /// </summary>
        private static bool IsResourceForProduct(string resource, string productCode, DownloadType downloadType)
        {
            string category;
            switch (downloadType)
            {
                case DownloadType.BootCode:
                    category = "boot";
                    break;
                case DownloadType.MainCodeAndDeleteApplication:
                case DownloadType.MainCode:
                    category = "main";
                    break;
                case DownloadType.RadioCode:
                    category = "radio";
                    break;
                default:
                    return false;
            }

            // The product code goes into the pattern as given, so characters with regex meaning in
            // it act as pattern syntax.
            var filter = new Regex(string.Format(@"^{0}\.{1}\.", productCode, category), RegexOptions.IgnoreCase);
            return filter.IsMatch(resource);
        }

        /// <summary>
        /// Opens the device session and stores what later blocks need. Any failure is rethrown as
        /// Err0148 with the device identifier.
        /// </summary>
        private void StartDownloadSession()
        {
            try
            {
                updateAllCommands("StatusMessage", AgentString.Get("StartingDownloadSession"));
                updateAllCommands("StatusEnumValue", LoadAction.StartingDownloadSession);

                StringBuilder traceLogLine = new StringBuilder();
                DataTypes.Command dlCommand = BuildStartDownloadSessionCommandRequest(traceLogLine);

                AgentLog.WriteInfo(ClassName, "StartDownloadSession", string.Format(System.Globalization.CultureInfo.CurrentUICulture, AgentString.Get("Trace0087"), traceLogLine.ToString()));

                // Unlike block transfers, the session request goes to the site device reference,
                // with a 120-second timeout.
                object response = RequestQueue.Instance.CreateRequest(FunctionId.Synchronize, siteDeviceReference, new object[] { dlCommand }, TimeSpan.FromSeconds(120));

                DataTypes.Command commandResponse = response as DataTypes.Command;
                if (commandResponse != null)
                {
                    var paramsOut = processCommandResponse(commandResponse);
                    // The device names the load manager that receives blocks, and the new
                    // reference is announced through notifyLoadReferenceChange.
                    loadManagerReference = DataReference.Parse(paramsOut[(int)StartDownloadSessionProperties.LoadManagerReference].Value.ToString());
                    notifyLoadReferenceChange();
                    // Session id and block size both come from positions in the reply defined by
                    // StartDownloadSessionProperties.
                    SessionId = Convert.ToUInt32(paramsOut[(int)StartDownloadSessionProperties.LoadSessionId].Value);
                    transferSize = Convert.ToUInt32(paramsOut[(int)StartDownloadSessionProperties.TransferSize].Value);
                    // Cleared for the new session.
                    HasReadyForNextBlock = false;
                    AgentLog.WriteInfo(ClassName, "StartDownloadSession", string.Format(System.Globalization.CultureInfo.CurrentUICulture, AgentString.Get("Trace0066"),
                                                deviceIdentifier, SessionId, activeCommands[0].MacAddress, activeCommands[0].RouterMacAddress));
                }
                else if (response is StatusResult)
                {
                    StatusResult statusResult = response as StatusResult;
                    // A non-success status aborts the session. A successful status sets nothing,
                    // so the earlier session id and transfer size stay in place.
                    if (statusResult.Code != Status.Success)
                    {
                        string Description = statusResult.Code.ToString();
                        throw new AgentException(statusResult.Code, Description);
                    }
                }
            }
            catch (Exception e)
            {
                throw new AgentException(string.Format(System.Globalization.CultureInfo.CurrentUICulture, AgentString.Get("Err0148"), deviceIdentifier, e.Message));
            }
        }

        /// <summary>
        /// Builds START_DOWNLOAD_SESSION with one list parameter whose order is positional. It
        /// holds trunk, client id, code download type, version properties, operation type, MAC
        /// list, router MAC, total size and PAN id. Then come the address list and, when files are
        /// listed, the file table and switchover flag. The same values are written to the caller's
        /// builder for the log.
        /// </summary>
        private DataTypes.Command BuildStartDownloadSessionCommandRequest(StringBuilder commandStringBuilder)
        {
            List<string> logLine = new List<string>();
            DataTypes.Command dlCommand = new DataTypes.Command();
            dlCommand.ID = (ushort)Constants.SynchronizeCommand.START_DOWNLOAD_SESSION;
            GarvevexList paramList = new GarvevexList();
            CommandParameter[] dlAppParam = new CommandParameter[1];
            // Trunk is 1 unless the connection is Ethernet, where the web service adapter supplies
            // it.
            ushort trunk = 1;

            if (ConnectionAgent.Instance.ConnectionType == CommunicationType.ETHERNET)
            {
                trunk = ((WSAdapter)ConnectionAgent.Instance.GetServiceAdaptor()).DeviceTrunk;
            }

            logLine.Add(string.Format("Trunk: {0}", trunk));
            paramList.Add(trunk);

            logLine.Add("Client Id: " + CommandSet.ClientId);
            paramList.Add(CommandSet.ClientId);

            // The name lookup returns null for undefined values, so the log shows an empty name
            // next to the number.
            ushort codeDownloadType = activeCommands[0].DownloadType;
            var codeDownloadTypeName = Enum.GetName(typeof(CodeDownloadType), codeDownloadType);
            logLine.Add(string.Format("Download Type: {0} ({1})", codeDownloadTypeName, codeDownloadType));
            paramList.Add(new CustomSerializableGarvevexEnum(codeDownloadType));


            GarvevexList modelListElement = new GarvevexList();
            logLine.Add("Model Name: " + activeCommands[0].ProductCode);
            modelListElement.Add(new CustomSerializableGarvevexEnum((ushort)Constants.EcnDeviceProperty.MODEL_NAME));
            modelListElement.Add(activeCommands[0].ProductCode);

            GarvevexListOf versionInfoPropertiesList = new GarvevexListOf();
            versionInfoPropertiesList.Add(modelListElement);

            // DMCS and ACS versions are sent only for Objects downloads once the CAF is loaded. An
            // empty version string becomes 1, and non-numeric text makes the conversion throw.
            if (moiGenerator != null && downloadType == DownloadType.Objects)
            {
                GarvevexList dmcsElement = new GarvevexList();
                dmcsElement.Add(new CustomSerializableGarvevexEnum((ushort)Constants.EcnDeviceProperty.DMCS_VERSION));
                ushort dmcsVersion;
                if (string.IsNullOrEmpty(moiGenerator.DmcsVersion))
                {
                    dmcsVersion = 1;
                }
                else
                {
                    dmcsVersion = Convert.ToUInt16(moiGenerator.DmcsVersion);
                }

                dmcsElement.Add(dmcsVersion);
                logLine.Add(string.Format("DMCS Version: {0}", dmcsVersion));

                versionInfoPropertiesList.Add(dmcsElement);

                GarvevexList acsElement = new GarvevexList();
                acsElement.Add(new CustomSerializableGarvevexEnum((ushort)Constants.EcnDeviceProperty.ACS_VERSION));
                ushort acsVersion;
                if (string.IsNullOrEmpty(moiGenerator.AcsVersion))
                {
                    acsVersion = 1;
                }
                else
                {
                    acsVersion = Convert.ToUInt16(moiGenerator.AcsVersion);
                }
                acsElement.Add(acsVersion);
                logLine.Add(string.Format("ACS Version: {0}", acsVersion));

                versionInfoPropertiesList.Add(acsElement);
            }

            paramList.Add(versionInfoPropertiesList);

            logLine.Add(string.Format("Download Operation Type: {0} ({1})", downloadType, (ushort)downloadType));
            paramList.Add(new CustomSerializableGarvevexEnum((ushort)downloadType));

            GarvevexList mstpMacAddress = new GarvevexList();
            // One MAC address is sent per active command, in command order.
            var macAddresses = activeCommands.Select(command => command.MacAddress);
            logLine.Add("MAC Addresses: " + String.Join(", ", macAddresses));
            foreach (var macAddress in macAddresses)
            {
                mstpMacAddress.Add(macAddress);
            }
            paramList.Add(mstpMacAddress);

            logLine.Add(string.Format("Router MAC Address: {0}", activeCommands[0].RouterMacAddress));
            paramList.Add(activeCommands[0].RouterMacAddress);

            // Length of the current source stream; for background downloads this is only the first
            // file.
            uint totalFileSize = (uint)fileStream.Length;
            logLine.Add(string.Format("Total File Size: {0}", totalFileSize));
            paramList.Add(totalFileSize);

            logLine.Add(string.Format("Pan Id: {0}", activeCommands[0].PanId));
            paramList.Add(activeCommands[0].PanId);

            var addressList = new GarvevexList();
            // The address list stays empty unless BACoid addressing is on, in which case it holds
            // the device object for the instance number.
            if (activeCommands[0].AppParams.UseBACoidAddressing)
            {
                logLine.Add(string.Format("Instance Number: {0}", activeCommands[0].InstanceNumber));
                addressList.Add(new GarvevexBACoid(ClassId.DEVICE, activeCommands[0].InstanceNumber));
            }
            paramList.Add(addressList);

            // Each listed file id is sent with its stream's length, read through
            // backgroundStrategy, which is assigned only in the Background branch of Download.
            if (activeCommands[0].AppParams.FilesToTransfer != null)
            {
                var fileIds = activeCommands[0].AppParams.FilesToTransfer.Cast<GarvevexBACoid>();
                logLine.Add("Background File BACoids: " + string.Join(", ", fileIds));
                var filesNamesAndLengths = new GarvevexList();
                foreach (var fileId in fileIds)
                {
                    var fileNamesAndLength = new GarvevexStruct(2);
                    fileNamesAndLength.Add(fileId);
                    // This local shadows the fileStream field, so measuring lengths leaves the
                    // field untouched.
                    var fileStream = backgroundStrategy.GetStream(fileId.ToString());
                    fileNamesAndLength.Add((uint)fileStream.Length);
                    filesNamesAndLengths.Add(fileNamesAndLength);
                }

                paramList.Add(filesNamesAndLengths);

                logLine.Add(string.Format("Switchover Option: {0}", activeCommands[0].AppParams.ResetOnBackgroundCompletion));
                paramList.Add(activeCommands[0].AppParams.ResetOnBackgroundCompletion);
            }

            // The log text is appended to the builder supplied by the caller, which writes it out.
            commandStringBuilder.Append(string.Join(", ", logLine));

            dlAppParam[0] = new CommandParameter();
            dlAppParam[0].Value = paramList;
            dlCommand.Parameters = dlAppParam;

            return dlCommand;
        }

        /// <summary>
        /// Prepares block splitting for the current stream without sending anything; TransferBlock
        /// sends the blocks.
        /// </summary>
        private void TransferFile()
        {
            try
            {
                // transferSize must already hold the session's block size, which is why this runs
                // after StartDownloadSession.
                fileSystem = new AgentFileSystem(fileStream, transferSize);
            }
            catch (Exception e)
            {
                // If construction fails the field still holds the previous file system, if there
                // was one, and that is what gets closed.
                if (fileSystem != null)
                {
                    fileSystem.Close();
                }
                AgentLog.WriteError(ClassName, "TransferFile", e.Message);
                throw new AgentException(e.Message);
            }


            // Status moves to the file-transfer phase once the file system exists.
            updateAllCommands("StatusMessage", AgentString.Get("StartDownload"));
            updateAllCommands("StatusEnumValue", LoadAction.StartDownload);
            updateAllCommands("OperationPhase", OperationPhase.TransferringFiles);
        }

        #endregion
    }
}
