using System;
using System.Data;
using System.Globalization;
using System.Text;
using System.Threading;
using SolreTra.Garvevex.DataAccess.Communication;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.Garvevex.DataAccess.Synchronization.Operation;
using SolreTra.GarvevexIII.Constants;

#pragma warning disable 0067

namespace SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement
{
    /// <summary>
    /// Handles the command to be performed on field controllers.
    /// </summary>
    [Serializable]
    internal class CommandHandler
    {
        #region Member Variables
        /// <summary>
        /// Class name.
        /// </summary>
        private const string className = "CommandHandler";

        /// <summary>
        /// Current command being executed.
        /// </summary>
        protected readonly Command[] activeCommands;

        /// <summary>
        /// The downloadManager reference very specific to the device for which operation is being performed.
        /// The MeSAI uses the loadManagerReference under a device to give preference to operation and prevent load balancing.
        /// Preference to operation is achieved through assigning requests with loadManagerReference to Medium queue.
        /// </summary>
        protected DataReference loadManagerReference;

        /// <summary>
        /// Device identifier.
        /// </summary>
        protected readonly string deviceIdentifier;

        /// <summary>
        /// Session id.
        /// </summary>
        protected uint sessionId;

        /// <summary>
        /// Has the BAS device indicated that it is ready for the next binary transmission?
        /// </summary>
        private bool hasReadyForNextBlock = true;

        #endregion

        #region Constructor
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="commands">commands to execute.</param>
        /// <param name="loadManagerReference">manager reference that the family of commands should use.</param>
        internal CommandHandler(Command[] commands, DataReference loadManagerReference)
        {
            // store the list of commands
            activeCommands = commands;

            // Update network and MAC address
            this.updateNetworkAndMacAddress();

            // Set the current device nickName
            if (commands[0].AppParams.UseBACoidAddressing)
            {
                // With BACoid addressing the device is shown by network and instance number, e.g.
                // "X {5 : i.40000}". Otherwise it is shown by network, MAC and router MAC.
                deviceIdentifier = string.Format(CultureInfo.CurrentUICulture, "{0} {{{1} : i.{2}}}", commands[0].ProductCode, commands[0].NetworkNumber, commands[0].InstanceNumber);
            }
            else
            {
                deviceIdentifier = string.Format(CultureInfo.CurrentUICulture, "{0} {{{1} : {2}.{3}}}", commands[0].ProductCode, commands[0].NetworkNumber, commands[0].MacAddress, commands[0].RouterMacAddress);
            }

            AgentLog.WriteTrace(
                className,
                className,
                string.Format(CultureInfo.CurrentUICulture,
                    AgentString.Get("Trace0007"),
                    commands[0].Operation.ToString("G"),
                    deviceIdentifier));

            this.loadManagerReference = loadManagerReference;
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Activate the command.
        /// </summary>
        internal void Activate()
        {
            string text = string.Format(CultureInfo.CurrentUICulture, "The {0} operation for {1} started at {2}", activeCommands[0].Operation.ToString("G"), deviceIdentifier, DateTime.Now);

            AgentLog.WriteInfo(className, "Activate", text);

            this.updateAllCommands("StartTime", DateTime.Now);
            this.updateAllCommands("OperationPhase", OperationPhase.PreparingForLoad);

            if (ConnectionAgent.Instance.IsConnected)
            {
                // The thread is started before it is named, so the first log lines written by
                // PerformOperation may come before the name is set.
                Thread thread = new Thread(PerformOperation);
                thread.Start();

                thread.Name = deviceIdentifier;

                AgentLog.WriteTrace(className, "Activate", string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0008"), thread.Name));
            }
            else
            {
                // Agent is aborting operation
                this.handleFailure(AgentString.Get("Err0136"), false);
            }
        }

        /// <summary>
        /// Abort operation.
        /// </summary>
        internal void Abort()
        {
            foreach (Command command in activeCommands)
            {
                // Resets each command to Waiting and clears its progress and start time.
                // AcceptChanges then commits these values as the row's unchanged state.
                command.State = CommandState.Waiting;
                    command.StatusMessage = command.State.ToString("G");
                command.Progress = 0;
                command.StartTime = DateTime.MinValue;

                command.AcceptChanges();
            }

            OperationCompleteEventArgs e = new OperationCompleteEventArgs(activeCommands);
            this.OnAbortComplete(e);
        }
        #endregion

        #region TS Handling
        /// <summary>
        /// Has a trunk status response been received for this handler?
        /// </summary>
        internal bool TrunkStatusProcessing { get; set; }

        /// <summary>
        /// Process the information in a TrunkStatus message.
        /// </summary>
        /// <param name="manager">Load manager.</param>
        /// <param name="sessionId">Transaction id.</param>
        /// <param name="macAddress">MAC address of BAS device.</param>
        /// <param name="instanceNumber">Instance number (if MAC could not be specified).</param>
        /// <param name="deviceLoadStatus">Status of BAS operation.</param>
        /// <param name="deviceLSErrorCode">Device LS Error Value</param>
        /// <param name="jalberioDevStatus">System status of BAS device.</param>
        /// <param name="msgHdrStatusType">Device Status Type</param>
        /// <param name="msgHdrStatusValue">Device Status Value</param>
        /// <param name="progress">Progress of operation.</param>
        /// <param name="operation">Operation type.</param>
        internal Action<object> ProcessTrunkStatusResponse(Manager manager, uint sessionId, ushort macAddress, uint? instanceNumber, LoadStatus deviceLoadStatus, int deviceLSErrorCode, JalberioSystemStatus jalberioDevStatus, int msgHdrStatusType,    
                                                            int msgHdrStatusValue, ushort progress, short operation)
        {
            this.TrunkStatusProcessing = true;

            // Work that must run after the lock is released is returned as an action for the
            // caller to invoke. A no-op is returned when there is none, so the caller can always
            // invoke the result without a null check.
            Action<object> action = _ => {};

            AgentLog.WriteInfo(
                className,
                "ProcessTrunkStatusResponse",
                string.Format(CultureInfo.CurrentUICulture,
                    AgentString.Get("Trace0009"),
                    sessionId.ToString(),
                    macAddress,
                    instanceNumber,
                    deviceLoadStatus.ToString("G"),
                    deviceLSErrorCode,
                    jalberioDevStatus.ToString("G"),
                    msgHdrStatusType,
                    msgHdrStatusValue,
                    progress,
                    ((OperationType)operation).ToString("G")
                    ));

            // Locks on the CommandTable type, so every handler in the process shares this one
            // lock. Status reports for different devices are therefore handled one at a time, and
            // command rows are never updated by two handlers at once.
            lock (typeof(CommandTable))
            {
                try
                {
                    // fetch string from default resources
                    string str = AgentString.Get("LoadErr" + deviceLSErrorCode.ToString("000", CultureInfo.InvariantCulture));
                    // Error codes that have no resource string fall back to LoadErr000. The code
                    // is formatted to three digits, so code 7 is looked up as LoadErr007.
                    if (str == null)
                    {
                        // unknown error code
                        str = AgentString.Get("LoadErr000");
                    }

                    // adjust progress 
                    DownloadAgent downloadAgent = this as DownloadAgent;
                    if (downloadAgent != null)
                    {
                        // Integer division, because progress is a ushort and GetTasksCount is an
                        // integer, so the per-task share is truncated before it reaches the float.
                        // Example: progress 50 with 3 tasks gives 16, not 16.67.
                        float totalProgress = progress / downloadAgent.GetTasksCount;
                        // Scales the current task's progress into its slice of the whole run, with
                        // task indexes counted from 1. Example: task 2 of 3 at 50% gives 16 + (1 *
                        // 100 / 3) = 16 + 33 = 49.
                        totalProgress = totalProgress + ((downloadAgent.GetCurrentTaskIndex - 1) * 100 / downloadAgent.GetTasksCount);
                        progress = (ushort)totalProgress;
                    }

                    switch (deviceLoadStatus)
                    {
                        case LoadStatus.Error:
                            // Only error codes 57 and 50 have the message header status type and
                            // value appended to the text.
                            if (deviceLSErrorCode == 57 ||
                                deviceLSErrorCode == 50)
                            {
                                str += string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0014"), msgHdrStatusType, msgHdrStatusValue);
                            }

                            // an error occurred
                            throw new AgentException(str);

                        case LoadStatus.RetrievingDeviceStatus:
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("GetDeviceStatus"));
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.GetDeviceStatus);
                            this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);
                            break;

                        case LoadStatus.TransferToDeviceInProgress:
                            this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.TransferringToDevice);
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("Downloading"));
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.Downloading);
                            this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);
                            break;

                        case LoadStatus.ReadyForNextBlock:
                            this.HasReadyForNextBlock = true;

                            if (operation == 3)
                            {
                                this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.TransferringToComputer);
                                this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("Uploading"));
                                this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.Uploading);
                                this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);

                                // This runs only if this handler is an UploadAgent. Operation 3 is
                                // checked before the cast, so the cast would throw on any other
                                // handler type.
                                action = _ =>
                                {
                                    ((UploadAgent)this).uploadData();
                                };
                            }
                            else
                            {
                                this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.TransferringToDevice);
                                this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("Downloading"));
                                this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.Downloading);
                                this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);

                                // This cast assumes that every handler taking a non-3 operation
                                // through this branch is a DownloadAgent. Any other type throws
                                // InvalidCastException when the action runs, outside this try
                                // block.
                                action = _ =>
                                {
                                    ((DownloadAgent)this).TransferBlock();
                                };
                            }

                            break;

                        case LoadStatus.ReadyForNextFile:

                            this.HasReadyForNextBlock = true;
                            // The cast to DownloadAgent happens when the caller runs the action,
                            // not here. An invalid cast is therefore not caught by the catch
                            // below.
                            action = _ =>
                            {
                                ((DownloadAgent)this).TransferNextFile();
                            };
                            break;

                        case LoadStatus.TransferComplete:
                            // For now only upload enters here and we have 0 - 100% for GetDeviceStatus, 0-100% for UploadFile.
                            // progress data is still coming in between as UploadAgent calls TransferNextFile at the end of each file.

                            if (operation == 7)
                            {
                                this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);
                                this.updateActiveCommands(macAddress, instanceNumber, "OperationPhase", OperationPhase.TransferComplete);
                            }
                            else
                            {
                                this.updateAllCommands("Progress", progress);
                                this.updateAllCommands("OperationPhase", OperationPhase.TransferComplete);
                            }

                            this.notifyManagerTransferComplete();
                            break;

                        case LoadStatus.TransferToComputerInProgress:
                            this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.TransferringToComputer);
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("Uploading"));
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.Uploading);
                            this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);
                            break;

                        case LoadStatus.TransferToDeviceSuccessful:
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("DownloadComplete"));
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.DownloadComplete);
                            this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);

                            // In a multi-task download, the success of one task starts the next
                            // task. The command is not marked complete until the last task
                            // succeeds.
                            if ((downloadAgent != null) && downloadAgent.TaskPending)
                            {
                                downloadAgent.ExecuteNextTask();
                            }
                            else
                            {
                                this.updateActiveCommands(macAddress, instanceNumber, "OperationPhase", OperationPhase.OperationComplete);
                                this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.CompletedSuccessfully);
                                // A single-device handler completes at once. A multicast handler
                                // notifies the manager only after every device has reached a final
                                // state.
                                if (activeCommands.GetLength(0) == 1)
                                {
                                    this.notifyManagerLoadComplete();
                                }
                                else
                                {
                                    if (this.CheckAllMulticastDeviceLoaded())
                                    {
                                        this.notifyManagerLoadComplete();
                                    }
                                }
                            }

                            break;

                        case LoadStatus.SeededTransferToDeviceSuccessful:
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("DownloadComplete"));
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.DownloadComplete);
                            this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);
                            this.updateActiveCommands(macAddress, instanceNumber, "OperationPhase", OperationPhase.OperationComplete);

                            // the device downloaded flash successfully. Write completion to the log.
                            AgentLog.WriteHistory(
                                this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.CompletedSuccessfully).CreateHistoryString());

                            if (this.CheckAllMulticastDeviceLoaded())
                            {
                                this.notifyManagerLoadComplete();
                            }

                            break;

                        case LoadStatus.TransferToDeviceFailed:
                            // The error log is read through a device request. It is deferred to an
                            // action so that it runs outside the CommandTable lock.
                            action = _ =>
                            {
                                this.checkError(macAddress, instanceNumber, progress, jalberioDevStatus);
                            };

                            // Failed download and one MAC address
                            if (activeCommands.GetLength(0) == 1)
                            {
                                // Calling cleanup function to close any open File for this controller.
                                this.CleanUp();
                                AgentLog.WriteTrace(className, "ProcessTrunkStatusResponse", AgentString.Get("Trace0010"));
                                this.handleFailure(manager, macAddress, instanceNumber, str, false);
                            }
                            else
                            {
                                // Failed download and multiple MACs
                                this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.Failed);
                                if (this.CheckAllMulticastDeviceLoaded())
                                {
                                    // Calling cleanup function to close any open File for this controller.
                                    this.CleanUp();
                                    AgentLog.WriteTrace(className, "ProcessTrunkStatusResponse", AgentString.Get("Trace0011"));
                                    this.handleFailure(manager, macAddress, instanceNumber, str, false);
                                }
                                else
                                {
                                    AgentLog.WriteTrace(className, "ProcessTrunkStatusResponse", AgentString.Get("Trace0012"));
                                    // Other devices in the multicast are still running, so the
                                    // failure is recorded without notifying the manager (multicast
                                    // = true).
                                    this.handleFailure(manager, macAddress, instanceNumber, str, true);
                                }
                            }

                            break;

                        case LoadStatus.TransferToComputerSuccessful:
                            // Assertion that only operations numbered 4 or below report a
                            // successful transfer to the computer.
                            AgentAssert.CheckCondition(operation <= 4, "ProcessTrunkStatusResponse", 0);

                            this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("UploadCafFile"));
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.UploadCafFile);

                            // Only upload operation 3 saves the uploaded files as CAF. Other
                            // operations go straight on to complete.
                            if (operation == 3)
                            {
                                (this as UploadAgent).saveFilesAsCAF();
                            }

                            this.updateActiveCommands(macAddress, instanceNumber, "Progress", progress);
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", AgentString.Get("UploadComplete"));
                            this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.UploadComplete);
                            this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.CompletedSuccessfully);
                            this.updateActiveCommands(macAddress, instanceNumber, "OperationPhase", OperationPhase.OperationComplete);

                            this.notifyManagerLoadComplete();
                            break;

                        case LoadStatus.TransferToComputerFailed:
                            this.CleanUp();
                            this.handleFailure(manager, macAddress, instanceNumber, str, false);
                            break;

                        case LoadStatus.OK:
                            // Just go on. 
                            break;

                        default:
                            string message = string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Err0137"), deviceLoadStatus, deviceLSErrorCode);
                            AgentLog.WriteError(className, "ProcessTrunkStatusResponse", message);

                            break;
                    }
                }
                catch (Exception ex)
                {
                    // Any exception, including the deliberate throw for LoadStatus.Error, fails
                    // the device with multicast = false. This notifies the manager even in the
                    // middle of a multicast.
                    this.handleFailure(manager, macAddress, instanceNumber, ex, (int)deviceLoadStatus, deviceLSErrorCode, false);
                }

                // Returned from inside the lock. If an exception was caught, the action may
                // already have been set before the failure, and it is still returned.
                return action;
            }
        }

        /// <summary>
        /// Check if all multicast devices have been loaded.
        /// </summary>
        private bool CheckAllMulticastDeviceLoaded()
        {
            foreach (Command command in this.activeCommands)
            {
                // Deleted and Failed count as finished alongside CompletedSuccessfully. Any other
                // state means at least one device is still loading.
                if ((command.State != CommandState.CompletedSuccessfully) &&
                    (command.State != CommandState.Deleted) &&
                    (command.State != CommandState.Failed))
                {
                    return false;
                }
            }

            return true;
        }
        #endregion

        #region Load Reference Change Methods
        ///<summary>Handles the event raised when we need to change our load reference.</summary>
        internal delegate void LoadReferenceChangeEventHandler(object sender, OperationCompleteEventArgs e);

        ///<summary>The event that will be raised when the load reference changes.</summary>
        internal event LoadReferenceChangeEventHandler LoadReferenceChangeEvent;

        /// <summary>
        /// Fires the LoadReferenceChangeEvent event.
        /// </summary>
        /// <param name="e">Event arguments passed to the handler.</param>
        private void OnLoadReferenceChanged(OperationCompleteEventArgs e)
        {
            if (LoadReferenceChangeEvent != null)
            {
                LoadReferenceChangeEvent(this, e);
                // The event is cleared after it fires, so each subscriber is notified at most once
                // per subscription.
                LoadReferenceChangeEvent = null;
            }
        }
        #endregion

        #region Operation Complete Methods
        ///<summary>Handles the event raised when this operation is complete.</summary>
        internal delegate void OperationCompleteEventHandler(object sender, OperationCompleteEventArgs e);

        ///<summary>The event that will be raised when the operation is complete.</summary>
        internal event OperationCompleteEventHandler OperationCompleteEvent;

        /// <summary>
        /// Fires the OperationCompleteEvent event.
        /// </summary>
        /// <param name="e">Event arguments passed to the handler.</param>
        private void OnOperationComplete(OperationCompleteEventArgs e)
        {
            if (this.OperationCompleteEvent != null)
            {
                this.OperationCompleteEvent(this, e);
                // Clearing the handlers makes sure the manager gets only one completion notice,
                // even if a second failure or completion path reaches this point.
                this.OperationCompleteEvent = null;
            }
        }
        #endregion

        #region Abort Complete Event
        ///<summary>Handles the event raised when this operation is aborted.</summary>
        internal delegate void AbortCompleteEventHandler(object sender, OperationCompleteEventArgs e);

        ///<summary>The event that will be raised when the operation is aborted.</summary>
        internal event AbortCompleteEventHandler AbortCompleteEvent;

        /// <summary>
        /// Fires the AbortCompleteEvent event.
        /// </summary>
        /// <param name="e">Event arguments passed to the handler.</param>
        private void OnAbortComplete(OperationCompleteEventArgs e)
        {
            if (this.AbortCompleteEvent != null)
            {
                this.AbortCompleteEvent(this, e);
                // The handlers are cleared after one invocation, so a repeated Abort does not
                // notify twice.
                this.AbortCompleteEvent = null;
            }
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the active commands.
        /// </summary>
        internal Command[] ActiveCommands
        {
            get
            {
                return this.activeCommands;
            }
        }
        
        /// <summary>
        /// Gets or sets the session id.
        /// </summary>
        internal uint SessionId
        {
            get
            {
                return this.sessionId;
            }

            set
            {
                this.sessionId = value;
            }
        }

        /// <summary>
        /// Get or set the HasReadyForNextBlock flag.
        /// </summary>
        protected internal bool HasReadyForNextBlock
        {
            get
            {
                return this.hasReadyForNextBlock;
            }

            protected set
            {
                this.hasReadyForNextBlock = value;
            }
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Reads a single attribute from device instance whose instance number is known into an attribute instance.
        /// Note: ClassId.Device (255) is the classId and the BacnetObjectType is assumed to be Device. (i.e. CoRes40Mpx instance number is 40000)
        /// </summary>
        /// <param name="deviceInstance">Instance number of device object</param>
        /// <param name="classId">Type of device. (For now only Device supported)</param>
        /// <param name="attrNum">Attribute to read.</param>
        /// <param name="instanceNum">Instance number (usually 1)</param>
        /// <param name="timeoutSecs">Timeout in seconds</param>
        /// <returns>An AttributeInstance object</returns>
        private static AttributeInstance ReadSingleAttrFromDeviceInstance(uint? deviceInstance, ClassId classId, ClassAttr attrNum, int instanceNum, int timeoutSecs)
        {
            MstpReference mstpAddress = new MstpReference(deviceInstance, (ushort)classId, (uint)instanceNum);
            return Read(mstpAddress, attrNum, timeoutSecs);
        }

        /// <summary>
        /// Reads a single attribute from device MAC address into an attribute instance.
        /// </summary>
        /// <param name="macAddress">MAC address of device</param>
        /// <param name="classId">Type of device.</param>
        /// <param name="attrNum">Attribute to read.</param>
        /// <param name="instanceNum">Instance number (usually 1).</param>
        /// <param name="timeoutSecs">Timeout in seconds</param>
        /// <returns>An AttributeInstance object.</returns>
        private static AttributeInstance ReadSingleAttrFromMacAddress(ushort macAddress, ClassId classId, ClassAttr attrNum, uint? instanceNum, int timeoutSecs)
        {
            // The nullable instance number is cast to uint. A null value throws
            // InvalidOperationException here, before any request is sent.
            MstpReference mstpAddress = new MstpReference(macAddress, (ushort)classId, (uint)instanceNum);
            return Read(mstpAddress, attrNum, timeoutSecs);
        }

        /// <summary>
        /// Executes the Read function call that is given the device reference and attribute.
        /// </summary>
        /// <param name="mstpAddress"></param>
        /// <param name="attrNum"></param>
        /// <param name="timeoutSecs"></param>
        /// <returns></returns>
        internal static AttributeInstance Read(MstpReference mstpAddress, ClassAttr attrNum, int timeoutSecs)
        {
            AttributeInstance attrObjRead = null;

            // Item to read coProcessor revision
            GarvevexItem item = new GarvevexItem();
            item.Reference = mstpAddress;
            item.PropertyList = ((int)attrNum).ToString(CultureInfo.InvariantCulture);
            object[] parameters = { item };

            try
            {
                // The timeout is given in whole seconds. If the result is not GarvevexItems, or it
                // has no ReadObject, the method returns null.
                object result = RequestQueue.Instance.CreateRequest(FunctionId.Read, mstpAddress, parameters, new TimeSpan(0, 0, timeoutSecs));

                if (result is GarvevexItems)
                {
                    // "Flatten" the readobject to get the object info.
                    // We just want the receipient device object.
                    ObjectInstance readObjectObj = ((GarvevexItem)((GarvevexItems)result)[0]).ReadObject;
                    if (readObjectObj != null)
                    {
                        // We are assuming all objects have one property (attribute) that we are interested in here.
                        // Therefore we will get that by simply selecting the first one
                        attrObjRead = readObjectObj.Attributes[0];
                    }
                }
            }
            catch (Exception)
            {
                AgentLog.WriteError(className, "ReadSingleAttr", AgentString.Get("LoadErr046"));
                attrObjRead = null;
            }

            return attrObjRead;
        }

        /// <summary>
        /// Determine the radio code prefix from the product code and the coprocessor version of the device.
        /// A product code containing ZFR selects the ZFR18x0 codes, any other the ZFR18x1 codes.
        /// </summary>
        /// <param name="productCode">Product code of the device.</param>
        /// <param name="coprocessorVersion">Coprocessor version read from the device.</param>
        /// <returns>The radio code prefix (i.e. ZFR1830-0 or ZFR1831-0).</returns>
        public static string DetermineRadioCodePrefix(string productCode, string coprocessorVersion)
        {
            string radioCodePrefix;
            // A null product code is treated as a device that is not a router, so it selects the
            // ZFR18x1 codes.
            bool isRouter = productCode != null && productCode.Contains("ZFR");
            StringBuilder traceText = new StringBuilder();

            // Suffixes -1, -2 and -3 pick their own prefixes. Any other version, including one
            // with no suffix, falls back to the 1810-0/1811-0 pair. A null coprocessorVersion
            // throws here.
            if (coprocessorVersion.EndsWith("-1"))
            {
                radioCodePrefix = isRouter ? "ZFR1810-1" : "ZFR1811-1";
            }
            else if (coprocessorVersion.EndsWith("-2"))
            {
                radioCodePrefix = isRouter ? "ZFR1820-0" : "ZFR1821-0";
            }
            else if (coprocessorVersion.EndsWith("-3"))
            {
                radioCodePrefix = isRouter ? "ZFR1830-0" : "ZFR1831-0";
            }
            else
            {
                radioCodePrefix = isRouter ? "ZFR1810-0" : "ZFR1811-0";
            }

            string productCodeText = string.IsNullOrEmpty(productCode) ? "[No product code]" : productCode;
            traceText.AppendFormat("Product code = {0}, Coprocessor version = {1}, Radio code prefix = {2}", productCodeText, coprocessorVersion, radioCodePrefix);
            AgentLog.WriteTrace(className, "DetermineRadioCodePrefix", traceText.ToString());

            return radioCodePrefix;
        }

        /// <summary>
        /// Determine the radio code prefix by reading the coprocessor version from the device with the given MAC address.
        /// </summary>
        /// <param name="productCode">Product code of the device.</param>
        /// <param name="macAddress">MAC address of the device.</param>
        /// <returns>The radio code prefix, or an empty string if the coprocessor version could not be read.</returns>
        internal static string DetermineRadioCodePrefix(string productCode, ushort macAddress)
        {
            string radioCodePrefix = string.Empty;
            // ZFR product codes read coprocessor instance 2, and all others read instance 1.
            // Unlike the overload above, a null productCode throws here.
            uint coProcessorInstanceNum = (uint)(productCode.Contains("ZFR") ? 2 : 1);

            AttributeInstance coProcessorRevisionRead = ReadSingleAttrFromMacAddress(macAddress, ClassId.Coprocessor, ClassAttr.SoftwareCoProcessorRevAttr, coProcessorInstanceNum, Configuration.DownloadCodeReadAttrTimeout);
            // The read is retried exactly once. An empty string is returned if both attempts fail.
            if (coProcessorRevisionRead == null)
            {
                // try once more
                coProcessorRevisionRead = ReadSingleAttrFromMacAddress(macAddress, ClassId.Coprocessor, ClassAttr.SoftwareCoProcessorRevAttr, coProcessorInstanceNum, Configuration.DownloadCodeReadAttrTimeout);
            }

            StringBuilder traceText = new StringBuilder();
            if (coProcessorRevisionRead != null)
            {
                // Assumes the revision attribute holds a string. Any other value type throws
                // InvalidCastException here.
                radioCodePrefix = DetermineRadioCodePrefix(productCode, (string)coProcessorRevisionRead.Value);
                traceText.Append("Coprocessor Version for MAC addr ").Append(macAddress.ToString(CultureInfo.CurrentUICulture));
                traceText.Append("(").Append(productCode).Append(")").Append(" = ");
                traceText.Append((string)coProcessorRevisionRead.Value).Append("; Radio code prefix = ");
                traceText.Append(radioCodePrefix).Append(".");
                AgentLog.WriteTrace(className, "DetermineRadioCodePrefix", traceText.ToString());
            }
            else
            {
                traceText.Append("Unable to read Coprocessor Version from MAC addr ").Append(macAddress.ToString(CultureInfo.CurrentUICulture));
                traceText.Append(" (").Append(productCode).Append(").");
                AgentLog.WriteTrace(className, "DetermineRadioCodePrefix", traceText.ToString());
            }

            return radioCodePrefix;
        }

        /// <summary>
        /// Processes command response.
        /// </summary>
        /// <param name="cmdResponse">Response received for the command.</param>
        /// <returns>command parameters.</returns>
        protected CommandParameter[] processCommandResponse(DataTypes.Command cmdResponse)
        {
            // check for errors
            if (cmdResponse.ElemType == DataTypes.Command.CommandElements.CmdErrElem)
            {
                // The device error code is converted to a Status name by parsing its text. A code
                // with no matching Status member throws ArgumentException instead of
                // AgentException.
                throw new AgentException(((Status)Enum.Parse(typeof(Status), cmdResponse.CmdError.Code.ToString())).ToString());
            }

            CommandParameter[] responseParameters = cmdResponse.Parameters;
            AgentAssert.CheckCondition(responseParameters.Length != 0, "Invalid response received from SendCommand Function", 0);

            // round 1. get the first parameter
            GarvevexList aListParam = (GarvevexList)responseParameters[0].Value;
            // The first list element, with ElementId 0, marks a failed command. The second element
            // then carries the error code, formatted to three digits as LoadErrNNN.
            if (((CustomSerializableGarvevexEnum)aListParam[0]).ElementId == 0)
            {
                int errorCode = ((CustomSerializableGarvevexEnum)aListParam[1]).ElementId;
                throw new AgentException(AgentString.Get("LoadErr" + errorCode.ToString("000", CultureInfo.InvariantCulture)));
            }
            else
            {
                return responseParameters;
            }
        }

        /// <summary>
        /// Perform operation.
        /// </summary>
        protected virtual void PerformOperation()
        {
            // The derived classes should always provide implementation for this.
        }
        #endregion

        #region Handling Failures
        /// <summary>
        /// Handle failure.
        /// </summary>
        /// <param name="message">Failure message.</param>
        /// <param name="multicast">Is this a multicast command?</param>
        protected void handleFailure(string message, bool multicast)
        {
            string text;

            // Detached rows belong to deleted devices. They get only a log line, are never
            // updated, and the manager then receives an empty command list.
            if (activeCommands[0].RowState == DataRowState.Detached)
            {
                text = message;
            }
            else
            {
                text = string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0016"), activeCommands[0].Operation.ToString("G"), deviceIdentifier, message);
            }

            AgentLog.WriteError(className, "HandleFailure", text);

            if (activeCommands[0].RowState != DataRowState.Detached)
            {
                this.updateAllCommands("State", CommandState.Failed);
                this.updateAllCommands("StatusMessage", message);
                this.updateAllCommands("StatusEnumValue", LoadAction.Failed);
                this.updateAllCommands("OperationPhase", OperationPhase.OperationComplete);
            }

            // Multicast failures leave notification to whichever path finds that all devices have
            // finished.
            if (multicast == false)
            {
                this.notifyManagerLoadComplete();
            }
        }

        /// <summary>
        /// Handle failure.
        /// </summary>
        /// <param name="manager">Load manager.</param>
        /// <param name="macAddress">MAC address of device.</param>
        /// <param name="instanceNumber">Instance number of device (if MAC on device is not known).</param>
        /// <param name="message">Failure message.</param>
        /// <param name="multicast">Is this a multicast command?</param>
        private void handleFailure(Manager manager, ushort macAddress, uint? instanceNumber, string message, bool multicast)
        {
            string text = string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0016"), activeCommands[0].Operation.ToString("G"), deviceIdentifier, message);

            AgentLog.WriteError(className, "HandleFailure", text);

            // update the command
            this.updateActiveCommands(macAddress, instanceNumber, "StatusMessage", text);
            this.updateActiveCommands(macAddress, instanceNumber, "StatusEnumValue", LoadAction.Failed);
            this.updateActiveCommands(macAddress, instanceNumber, "OperationPhase", OperationPhase.OperationComplete);
            this.updateActiveCommands(macAddress, instanceNumber, "State", CommandState.Failed);

            // check if the failure is on a downlod operation
            if ((activeCommands[0].Operation == OperationType.TransferMainCodeToDevice)
                || (activeCommands[0].Operation == OperationType.TransferMainAndRadioCodeToDevice)
                || (activeCommands[0].Operation == OperationType.TransferRadioCodeToDevice)
                || (activeCommands[0].Operation == OperationType.SimultaneousMainAndRadioTransferToDevice)
                || (activeCommands[0].Operation == OperationType.SeededMainAndRadioTransferToDevice))
            {
                manager.Commands.SetApplicationDownloadToFailed(macAddress, activeCommands[0].RouterMacAddress, text);
            }

            if (multicast == false)
            {
                this.notifyManagerLoadComplete();
            }
        }

        /// <summary>
        /// Handle exception.
        /// </summary>
        /// <param name="ex">Exception.</param>
        /// <param name="multicast">Is this a multicast command?</param>
        protected void handleFailure(Exception ex, bool multicast)
        {
            AgentLog.WriteError(ex.GetType().Name + " encountered: '" + ex.Message + "'" + Environment.NewLine + ex.StackTrace);
            this.handleFailure(ex.Message, multicast);
        }

        /// <summary>
        /// Handle exception.
        /// </summary>
        /// <param name="manager">Load manager.</param>
        /// <param name="macAddress">MAC address of BAS device.</param>
        /// <param name="instanceNumber">Instance number of BAS device (if MAC on device is not known).</param>
        /// <param name="ex">Exception.</param>
        /// <param name="deviceLoadStatus">Load status on device.</param>
        /// <param name="deviceLSErrorCode">LS Error code on the device.</param>
        /// <param name="multicast">Is this a multicast command?</param>
        private void handleFailure(Manager manager, ushort macAddress, uint? instanceNumber, Exception ex, int deviceLoadStatus, int deviceLSErrorCode, bool multicast)
        {
            // An exception with an empty message is replaced by a message built from the device
            // load status and error code. Example: status 9 with error 57 gives "Code (9,57)".
            string failureMessage = ex.Message != string.Empty ? ex.Message : string.Format(CultureInfo.CurrentUICulture, "Error performing operation. Code ({0},{1})", deviceLoadStatus, deviceLSErrorCode);

            AgentLog.WriteError(ex.GetType().Name + " encountered: '" + ex.Message + "'" + Environment.NewLine + ex.StackTrace);
            this.handleFailure(manager, macAddress, instanceNumber, failureMessage, multicast);
        }

        /// <summary>
        /// Check the overall error
        /// </summary>
        private void checkError(ushort macAddress, uint? deviceInstance, ushort progress, JalberioSystemStatus jalberioDevStatus)
        {
            // The error log is read only when the device reports InstancesDeleted at exactly 99%
            // progress. Read or parse failures are ignored, because this step only adds detail to
            // the log.
            if (jalberioDevStatus == JalberioSystemStatus.InstancesDeleted && progress == 99)
            {
                // Error status is InstancesDeleted and progress is 99 then we want the error log for more info.
                try
                {
                    AttributeInstance errorLogAttrObj;
                    if (deviceInstance != null)
                    {
                        // A known instance number is preferred over the MAC address. Both reads
                        // use instance 1 and a 3-second timeout.
                        errorLogAttrObj = ReadSingleAttrFromDeviceInstance(deviceInstance, ClassId.Device, ClassAttr.ControllerErrorLogAttr, 1, 3);
                    }
                    else
                    {
                        errorLogAttrObj = ReadSingleAttrFromMacAddress(macAddress, ClassId.Device, ClassAttr.ControllerErrorLogAttr, (uint)1, 3);
                    }

                    if (errorLogAttrObj != null)
                    {
                        string errorLogDetails = ControllerErrorLog.DetermineDownloadError((GarvevexList)errorLogAttrObj.Value);
                        string message;
                        if (deviceInstance == null)
                        {
                            message = string.Format("Download failure at the device with MAC address {0}. {1}", macAddress, errorLogDetails);
                        }
                        else
                        {
                            message = string.Format("Download failure at the device with instance number {0}. {1}", deviceInstance, errorLogDetails);
                        }

                        AgentLog.WriteError(className, "HandleFailure", message);
                    }
                }
                catch 
                {
                }
            }
        }
        #endregion

        #region Updating Commands
        /// <summary>
        /// Update all commands.
        /// </summary>
        /// <param name="commandColumn">Column Name.</param>
        /// <param name="columnValue">Column value.</param>
        internal void updateAllCommands(string commandColumn, object columnValue)
        {
            try
            {
                foreach (Command commandObject in activeCommands)
                {
                    // if the command is marked for deletion, do not update it
                    if ((commandObject.RowToBeDeleted == false) && (commandColumn != null))
                    {
                        switch (commandColumn)
                        {
                            case "State":
                                commandObject.State = (CommandState)columnValue;
                                break;

                            case "StatusMessage":
                                commandObject.StatusMessage = (string)columnValue;
                                break;

                            case "StatusEnumValue":
                                // Convert.ToUInt16 accepts enums or any numeric type, but throws
                                // OverflowException for values outside 0..65535. That exception is
                                // logged, and the commands later in the array are left unchanged.
                                commandObject.StatusEnumValue = Convert.ToUInt16(columnValue, CultureInfo.InvariantCulture);
                                break;

                            case "Progress":
                                commandObject.Progress = Convert.ToUInt16(columnValue, CultureInfo.InvariantCulture);
                                break;

                            case "StartTime":
                                commandObject.StartTime = (DateTime)columnValue;
                                break;

                            case "OperationPhase":
                                commandObject.OperPhase = (OperationPhase)columnValue;
                                break;

                            default:
                                break;
                        }
                    }
                }
            }
            catch (Exception genEx)
            {
                AgentLog.WriteError(className, "updateAllCommands", genEx.ToString());
            }
        }

        /// <summary>
        /// Update active commands.
        /// </summary>
        /// <param name="macAddress">MAC address of BAS device.</param>
        /// <param name="instanceNumber">Instance number (if MAC is unknown).</param>
        /// <param name="commandColumn">Column to update.</param>
        /// <param name="columnValue">Value to set in column.</param>
        internal Command updateActiveCommands(ushort macAddress, uint? instanceNumber, string commandColumn, object columnValue)
        {
            Command command = null;
            try
            {
                foreach (Command commandObject in activeCommands)
                {
                    // if a particular mac address was supplied (the instance number should be null), then update the command with that mac address
                    // else, if the instance number was supplied (the mac address will be 0), then update the command with that instance number
                    bool bShouldUpdate = (instanceNumber == null)
                        ? commandObject.MacAddress == macAddress
                        : commandObject.InstanceNumber == instanceNumber;

                    // update the command if it is not set to be deleted
                    if (bShouldUpdate && (commandObject.RowToBeDeleted == false))
                    {
                        command = commandObject;

                        if (commandColumn != null)
                        {
                            switch (commandColumn)
                            {
                                case "StatusMessage":
                                    commandObject.StatusMessage = (string)columnValue;
                                    break;

                                case "StatusEnumValue":
                                    // Direct unboxing: callers pass a ushort or a LoadAction
                                    // (a ushort enum).
                                    commandObject.StatusEnumValue = (ushort)columnValue;
                                    break;

                                case "Progress":
                                    commandObject.Progress = (ushort)columnValue;
                                    break;

                                case "State":
                                    commandObject.State = (CommandState)columnValue;
                                    break;

                                case "OperationPhase":
                                    commandObject.OperPhase = (OperationPhase)columnValue;
                                    break;

                                default:
                                    break;
                            }
                        }
                    }
                }
            }
            catch (Exception genEx)
            {
                AgentLog.WriteError(className, "updateActiveCommands", genEx.ToString());
            }

            return command;
        }

        /// <summary>
        /// Update the network number and set the MAC address to 0 for commands
        /// to be sent to the Supervisory Controller.
        /// </summary>
        private void updateNetworkAndMacAddress()
        {
            foreach (Command command in this.activeCommands)
            {
                // Commands aimed at the connection's bus master take the connection's network
                // address and MAC 0.
                if (command.DeviceGuid == ConnectionAgent.Instance.BusMasterId)
                {
                    command.NetworkNumber = ConnectionAgent.Instance.NetworkAddress;
                    command.MacAddress= 0;
                }
            }
        }
        #endregion

        #region disposal and Clean up
        internal virtual void CleanUp()
        {
            // This will be implemented in the derived class.
        }
        #endregion

        #region Notification

        /// <summary>
        /// Notify the manager that the operation should be retried since a busy response was
        /// encountered.
        /// </summary>
        protected void notifyLoadReferenceChange()
        {
            OperationCompleteEventArgs e = new OperationCompleteEventArgs(this.loadManagerReference);
            this.OnLoadReferenceChanged(e);
        }

        /// <summary>
        /// Notify manager that load is complete.
        /// </summary>
        private void notifyManagerLoadComplete()
        {
            string text;

            // Deleted devices produce an empty argument list, so the manager can tell a deletion
            // from a real completion.
            if (activeCommands[0].RowState == DataRowState.Detached)
            {
                text = string.Format("Notifying Manager that an operation for {0} is completed.", deviceIdentifier);
            }
            else
            {
                text = string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0013"), activeCommands[0].Operation.ToString("G"), deviceIdentifier);
            }

            AgentLog.WriteInfo(className, "NotifyManagerLoadComplete", text);

            if (activeCommands[0].RowState != DataRowState.Detached)
            {
                // Write history
                AgentLog.WriteHistory(activeCommands[0].CreateHistoryString());

                OperationCompleteEventArgs e = new OperationCompleteEventArgs(activeCommands);
                this.OnOperationComplete(e);
            }
            else
            {
                // Notify manager that the device was deleted
                OperationCompleteEventArgs e = new OperationCompleteEventArgs(new Command[0]);

                this.OnOperationComplete(e);
            }
        }

        /// <summary>
        /// Notify that transfer is complete.
        /// </summary>
        private void notifyManagerTransferComplete()
        {
            string text = string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0015"), deviceIdentifier);

            AgentLog.WriteInfo(className, "NotifyManagerTransferComplete", text);
        }
        #endregion

        #region *** MeTX interface ***
        /// <summary>
        /// Check IsEqualTo
        /// </summary>
        /// <param name="obj">object to compare to.</param>
        /// <returns>true/false if equal</returns>
        internal bool isEqualTo(object obj)
        {
            // Equality is decided by the first command only.
            return activeCommands[0].isEqualTo(obj);
        }
        #endregion
    }

}
