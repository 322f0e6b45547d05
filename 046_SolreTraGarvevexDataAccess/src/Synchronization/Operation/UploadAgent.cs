/*
 * Uploads a set of files from a device to the computer. PerformOperation takes the file ids from
 * the first active command. It then calls upload, which prepares a per-device folder and opens the
 * first target file before starting a session with the site device's download manager. That reply
 * sets loadManagerReference and SessionId, and uploadData depends on both: each call fetches one
 * block and appends it to the file at the head of fileNamesList, moving to the next name after a
 * file's last block. saveFilesAsCAF then packs the same folder into the CAF file.
 */
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.Communication;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.Principal;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using Command = SolreTra.Garvevex.DataAccess.DataTypes.Command;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Operation
{
    /// <summary>
    /// Class to handle uploading of data from FEC
    /// </summary>
    internal class UploadAgent : CommandHandler
    {
        #region Private Variables

        private const string className = "UploadAgent";
        /// <summary>
        /// Holds the requested file ids in request order. The same order is used for the FileMap
        /// sent in the session request and for building fileNamesList, one name per id.
        /// </summary>
        private readonly List<FileOid> fileIdList;
        /// <summary>
        /// Holds the local target paths. The head entry is the file currently open in fileSystem,
        /// and it is removed when that file's last block arrives.
        /// </summary>
        private readonly List<string> fileNamesList;
        /// <summary>
        /// Stays null until getUploadFilesList opens the first target; uploadData replaces it each
        /// time a file completes and another name remains.
        /// </summary>
        private AgentFileSystem fileSystem;
        /// <summary>
        /// Addresses the site device's download manager. startUploadSession uses it, because at
        /// that point no session load manager is known yet.
        /// </summary>
        private readonly DataReference siteDeviceReference;

        #endregion

        /// <summary>
        /// Constructor of UploadAgent
        /// </summary>
        /// <param name="activeCommands">ActiveCommands</param>
        /// <param name="loadManagerReference">LoadManagerReference</param>
        internal UploadAgent(CommandManagement.Command[] activeCommands, DataReference loadManagerReference)
            : base(activeCommands, loadManagerReference)
        {
            // Starts from the connection's address and sets the item reference by transport; for
            // any other connection type, ETHERNET included, the reference keeps only what the
            // address gives.
            this.siteDeviceReference = new FullyQualifiedReference(ConnectionAgent.Instance.GetAddressReference());
            switch (ConnectionAgent.Instance.ConnectionType)
            {
                case CommunicationType.BTCVT:
                    ((FullyQualifiedReference)this.siteDeviceReference).ItemReference = "Bluetooth DL.DownloadManager";
                    break;
                case CommunicationType.BACNETIP:
                    ((FullyQualifiedReference)this.siteDeviceReference).ItemReference = "BacnetIP DL.DownloadManager";
                    break;
                case CommunicationType.ZIGBEE:
                    ((FullyQualifiedReference)this.siteDeviceReference).ItemReference = "Zigbee DL.DownloadManager";
                    break;
            }

            this.fileIdList = new List<FileOid>();
            this.fileNamesList = new List<string>();
        }


        /// <summary>
        /// Destructor of UploadAgent
        /// </summary>
        ~UploadAgent()
        {
            // The finalizer goes through CleanUp, so a target file left open is still closed.
            this.CleanUp();
        }

        /// <summary>
        /// Upload data based on command response results
        /// </summary>
        internal void uploadData()
        {
            // Any failure, a non-success status included, is logged with its full text and
            // rethrown as a plain AgentException that names only the device.
            try
            {
                // This requests the next block; its only parameter is the SessionId set by
                // startUploadSession.
                Command command = new Command { ID = 233 };
                command.Parameters = new CommandParameter[1];
                command.Parameters[0] = new CommandParameter();

                // command parameter - Session ID
                command.Parameters[0].Value = SessionId;

                RequestQueue requestQueue = RequestQueue.Instance;
                // The request goes to the session's load manager and waits up to two minutes. A
                // reply that is neither a Command nor a StatusResult is ignored, and nothing is
                // written.
                object response = requestQueue.CreateRequest((FunctionId)(ushort)RequestType.CommandRequest, loadManagerReference, new object[] { command }, TimeSpan.FromMinutes(2));

                var commandResult = response as Command;
                if (commandResult != null)
                {
                    var commandParameters = processCommandResponse(commandResult);

                    // Parameter 1 flags the last block of the current file, parameter 2 holds the
                    // block as Base64 text, and parameter 3 holds its block number, which is used
                    // only for the log.
                    bool lastFile = Convert.ToBoolean(commandParameters[1].Value);
                    byte[] data = Convert.FromBase64String(commandParameters[2].Value.ToString());
                    // An empty block fails this check and throws AgentException, which the catch
                    // below turns into the transfer error.
                    AgentAssert.CheckCondition(
                        data.Length != 0,
                        "uploadData",
                        AgentAssert.LineNumber);
                    uint blockNumber = Convert.ToUInt32(commandParameters[3].Value);
                    // Writes only append, so blocks must arrive in order; the block number is
                    // never used to position data in the file.
                    if (this.fileSystem != null)
                    {
                        this.fileSystem.Write(data, data.Length);
                    }

                    AgentLog.WriteInfo(className, "uploadData", string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0067"), blockNumber));

                    // On the last block the current file is closed and dropped from the head of
                    // the list, and the next name, if any, is opened for the following blocks.
                    // Example: with Static.pss then Dynamic.pss queued, the first final block
                    // closes Static.pss and opens Dynamic.pss.
                    if (lastFile)
                    {
                        if (this.fileSystem != null)
                        {
                            this.fileSystem.Close();
                        }

                        fileNamesList.RemoveAt(0);
                        if (fileNamesList.Count > 0)
                        {
                            this.fileSystem = new AgentFileSystem(fileNamesList[0]);
                        }
                    }
                }
                else if (response is StatusResult)
                {
                    var statusResult = response as StatusResult;
                    // A non-success status becomes an AgentException carrying that status; a
                    // success status means this call wrote nothing.
                    if (statusResult.Code != Status.Success)
                    {
                        var exceptionMessage = statusResult.Code.ToString();
                        throw new AgentException(statusResult.Code, exceptionMessage);
                    }
                }
            }
            catch (Exception innerException)
            {
                AgentLog.WriteError(className, "uploadData", innerException.ToString());
                var additionalText =
                    string.Format(
                        CultureInfo.CurrentUICulture,
                        "Unable to transfer data to computer from Transfer Manager for {0}.",
                        this.deviceIdentifier);
                AgentLog.WriteError(className, "uploadData", additionalText);
                throw new AgentException(additionalText);
            }
        }

        /// <summary>
        /// Save all files as st.caf file
        /// </summary>
        internal void saveFilesAsCAF()
        {
            // Reads from the same per-device folder (upload path plus device GUID) that
            // getUploadFilesList filled, so it runs after the blocks are written.
            string uploadFilePath = Configuration.UploadFilePath;
            string fileLocation = uploadFilePath + Path.DirectorySeparatorChar + activeCommands[0].DeviceGuid;
            var upload = new Upload();

            uint? instanceNumber = null;
            // The instance number is passed only when BACoid addressing is on; otherwise null is
            // passed.
            if (activeCommands[0].AppParams.UseBACoidAddressing)
            {
                instanceNumber = activeCommands[0].InstanceNumber;
            }

            var status = upload.FullUploadToCAF(fileLocation,
                activeCommands[0].FECFileName,
                activeCommands[0].MacAddress,
                instanceNumber,
                activeCommands[0].AppParams.DeviceFamily,
                activeCommands[0].AppParams.DeviceVersion);

            if (status != Status.Success)
            {
                // The message shows the status by its enum name.
                var exceptionMessage = string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Err0144"), ((Status)Enum.Parse(typeof(Status), status.ToString())).ToString());
                AgentLog.WriteError(className, "saveFilesAsCAF", exceptionMessage);
                throw new AgentException(exceptionMessage);
            }
            AgentLog.WriteInfo(className, "saveFilesAsCAF", string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0068"), activeCommands[0].FECFileName));
        }

        /// <summary>
        /// Close the file
        /// </summary>    
        internal override void CleanUp()
        {
            // Can run both when called directly and from the finalizer; closing an already closed
            // stream again has no further effect.
            if (this.fileSystem != null)
            {
                this.fileSystem.Close();
            }
        }

        /// <summary>
        /// Main performing operation method of UploadAgent
        /// </summary>
        protected override void PerformOperation()
        {
            // File ids are taken only for TransferApplicationToComputer. For any other operation
            // fileIdList stays empty, so the count check in getUploadFilesList throws and
            // handleFailure receives the error.
            if (activeCommands[0].Operation == OperationType.TransferApplicationToComputer)
            {
                foreach (var fileOid in activeCommands[0].AppParams.FilesToTransfer.Cast<GarvevexBACoid>())
                {
                    // Each BACoid's instance number is cast directly to FileOid.
                    this.fileIdList.Add((FileOid)fileOid.Instance);
                }
            }

            try
            {
                // Exceptions that escape upload are logged and not rethrown, so PerformOperation
                // itself completes.
                this.upload();
            }
            catch (Exception ex)
            {
                AgentLog.WriteError("DownloadAgent", "performOperation", ex.ToString());
            }
        }

        /// <summary>
        /// Method to start the upload process. This would get the list of files to upload, start the upload session and call methods to upload and save files.
        /// </summary>
        private void upload()
        {
            // All active commands are marked as transferring before any request is sent, so they
            // show the upload even if setup then fails.
            this.updateAllCommands("State", CommandState.TransferringToComputer);
            this.updateAllCommands("StatusMessage", AgentString.Get("InitUpload"));
            this.updateAllCommands("StatusEnumValue", LoadAction.InitUpload);

            try
            {
                // The local folder and the first target file are ready before the session starts.
                // If either step throws, handleFailure receives the exception and OperationPhase
                // is not advanced.
                this.getUploadFilesList();
                this.startUploadSession();
                this.updateAllCommands("OperationPhase", OperationPhase.TransferringFiles);
            }
            catch (Exception exception)
            {
                this.handleFailure(exception, false);
            }
        }

        /// <summary>
        /// Method to Populate the start upload session command request.
        /// </summary>
        private void startUploadSession()
        {
            try
            {
                this.updateAllCommands("StatusMessage", AgentString.Get("StartingUploadSession"));
                this.updateAllCommands("StatusEnumValue", LoadAction.StartingUploadSession);

                var command = this.buildStartUploadSessionCommandRequest();

                RequestQueue requestQueue = RequestQueue.Instance;
                // The request goes to siteDeviceReference with a two-minute timeout;
                // loadManagerReference is still the one given to the constructor at this point.
                object response = requestQueue.CreateRequest((FunctionId)(ushort)RequestType.CommandRequest, this.siteDeviceReference, new object[] { command }, TimeSpan.FromMinutes(2));

                var commandResponse = response as Command;
                if (commandResponse != null)
                {
                    var commandParameters = this.processCommandResponse(commandResponse);

                    // Parameter 1 of the reply names the session's load manager, which is parsed,
                    // stored and announced through notifyLoadReferenceChange; parameter 2 becomes
                    // SessionId. uploadData sends its block requests with both.
                    this.loadManagerReference = DataReference.Parse(commandParameters[1].Value.ToString());

                    this.notifyLoadReferenceChange();

                    this.SessionId = Convert.ToUInt32(commandParameters[2].Value);

                    AgentLog.WriteInfo(
                        className,
                        "StartUploadSession",
                        string.Format(
                        CultureInfo.CurrentUICulture,
                        AgentString.Get("Trace0072"),
                        activeCommands[0].MacAddress,
                        activeCommands[0].RouterMacAddress,
                        activeCommands[0].InstanceNumber));
                }
                else if (response is StatusResult)
                {
                    var statusResult = response as StatusResult;
                    // A non-success status throws; a success status leaves SessionId and
                    // loadManagerReference unchanged.
                    if (statusResult.Code != Status.Success)
                    {
                        var exceptionMessage = statusResult.Code.ToString();
                        throw new AgentException(statusResult.Code, exceptionMessage);
                    }
                }
            }
            catch (Exception ex)
            {
                // The log gets the full exception text, while the rethrown AgentException carries
                // only its message.
                AgentLog.WriteError(
                    className,
                    "StartUploadSession",
                    string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Err0146"), this.deviceIdentifier, ex.ToString()));
                throw new AgentException(
                    string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Err0146"), this.deviceIdentifier, ex.Message));
            }
        }

        /// <summary>
        /// Function to return the command request for Start Upload Session
        /// </summary>
        /// <returns>command with start upload session parameters</returns>
        private Command buildStartUploadSessionCommandRequest()
        {
            Command command = new Command { ID = 670 };
            // The single command parameter is this list. The order of the Add calls sets its
            // layout, which the comments below name position by position.
            var clientData = new GarvevexList();

            // command parameter - clientData
            CommandParameter[] commandParameters = new CommandParameter[1];

            // NetworkAccessPoint
            ushort routerCount = 1;
            // routerCount is 1 unless the connection is ETHERNET, in which case it takes the
            // WSAdapter's DeviceTrunk value.
            if (ConnectionAgent.Instance.ConnectionType == CommunicationType.ETHERNET)
            {
                routerCount = ((WSAdapter)ConnectionAgent.Instance.GetServiceAdaptor()).DeviceTrunk;
            }

            clientData.Add(routerCount);

            // ClientID
            clientData.Add(CommandSet.ClientId);

            // UpdateApplicationAndReferentialIntegrity
            clientData.Add(new CustomSerializableGarvevexEnum(0));

            // AreaConfig
            var areaConfig = new GarvevexList();
            areaConfig.Add(new CustomSerializableGarvevexEnum(0x46));
            areaConfig.Add(activeCommands[0].ProductCode);
            // AreaConfig is sent as a GarvevexListOf holding one inner list: a fixed enum value
            // followed by the command's product code.
            var areaCofigList = new GarvevexListOf();
            areaCofigList.Add(areaConfig);
            clientData.Add(areaCofigList);

            // TransactionMode
            clientData.Add(new CustomSerializableGarvevexEnum(0x05));

            // Device List
            var deviceList = new GarvevexList();
            deviceList.Add(activeCommands[0].MacAddress);
            clientData.Add(deviceList);

            // NetworkNumber
            clientData.Add(activeCommands[0].RouterMacAddress);

            // FileMap
            var fileMap = new GarvevexList();
            foreach (var fileId in this.fileIdList)
            {
                // Each FileOid goes in as a 16-bit value in fileIdList order; only the low 16 bits
                // survive the cast.
                fileMap.Add((ushort)(uint)fileId);
            }
            clientData.Add(fileMap);

            // PanId
            clientData.Add(activeCommands[0].PanId);

            // DeviceDataFilter is appended only with BACoid addressing, so the list has one more
            // entry in that case: a device-class BACoid for the command's instance number.
            if (activeCommands[0].AppParams.UseBACoidAddressing)
            {
                // DeviceDataFilter
                var extraData = new GarvevexList();
                extraData.Add(new GarvevexBACoid(ClassId.DEVICE_CLASS, activeCommands[0].InstanceNumber));
                clientData.Add(extraData);
            }

            commandParameters[0] = new CommandParameter();
            commandParameters[0].Value = clientData;
            command.Parameters = commandParameters;
            return command;
        }

        /// <summary>
        /// For all the files to upload - build the tempFile for use by Start Upload
        /// </summary>
        private void getUploadFilesList()
        {
            string uploadFilePath = Configuration.UploadFilePath;
            string fileLocation = uploadFilePath + Path.DirectorySeparatorChar + activeCommands[0].DeviceGuid;
            var upload = new Upload();
            // This is the same per-device folder that saveFilesAsCAF reads; it is created before
            // any target file is opened.
            upload.CreateDirectory(fileLocation);
            foreach (var fileOid in this.fileIdList)
            {
                var tempLocation = string.Empty;
                // Each known id maps to a fixed file name in the device folder. Checkout instead
                // uses the FEC file name with its extension changed to cvfile. An id not listed
                // still adds an empty path, so the names stay one per id.
                switch (fileOid)
                {
                    case FileOid.PssStatic:
                        tempLocation = fileLocation + Path.DirectorySeparatorChar + "Static.pss";
                        break;
                    case FileOid.PssDynamic:
                        tempLocation = fileLocation + Path.DirectorySeparatorChar + "Dynamic.pss";
                        break;
                    case FileOid.Moi:
                        // The Moi file is stored under the .moz name, the form
                        // AgentFileSystem.ConvertMozToMoi expects to decompress.
                        tempLocation = fileLocation + Path.DirectorySeparatorChar + "archive.moz";
                        break;
                    case FileOid.Checkout:
                        tempLocation = Path.ChangeExtension(activeCommands[0].FECFileName, "cvfile");
                        break;
                }

                this.fileNamesList.Add(tempLocation);
            }

            // An empty list throws AgentException here, before any file is opened.
            AgentAssert.CheckCondition(
                this.fileNamesList.Count > 0,
                "getUploadFilesList",
                AgentAssert.LineNumber);

            // Opening the first target with FileMode.Create truncates any earlier copy. If opening
            // fails, AgentFileSystem waits briefly, creates the parent folder and tries once more.
            this.fileSystem = new AgentFileSystem(this.fileNamesList[0]);
        }
    }
}
