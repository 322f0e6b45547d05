using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Timers;
using SolreTra.Garvevex.DataAccess.Communication;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.Garvevex.DataAccess.Synchronization.Operation;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement
{
    /// <summary>
    /// class to manage all operations and timer, delegates intialization and shutdown routine to following functions
    /// </summary>
    internal class Manager
    {
        #region private

        #region private Fields

        private const string className = "Manager";
        private readonly CommandTable commandTable;
        //Boolean used to indicate a Download, Upload, or Backup operations is in progress
        private bool isBusy;

        //Command handlers of the operations currently in progress
        private readonly List<CommandHandler> cmdHandlers = new List<CommandHandler>();

        //Reference to the load manager instance
        private DataReference loadManagerReference;

        //Timer to schedule a command for next activation
        private Timer managerTimer;

        //Timer used to schedule request for trunk
        private Timer trunkTimer;

        //Defined how long we want to wait to retry setting trunk status
        private const short TRUNK_TIMER_RETRY_TIMEOUT = 60;

        //This is the defined time out value for the trunk status failure if data is not
        //received over the bacnet trunk
        private const short TRUNK_TIMER_FAILURE_TIMEOUT = 180;

        //Time at which we started waiting for a trunk status reply
        private DateTime trunkTimerRetryTime = DateTime.MinValue;

        //Accumulated time without a trunk status reply
        private TimeSpan trunkTimerFailureTime = TimeSpan.MinValue;

        //Indicates that a full trunk status is requested
        private bool trunkRequestType = false;

        // Locking objects for activateCommand method
        private readonly Object trunkResponseMonitor = new Object();
        private readonly Object mainActiveCommandLockObject = new Object();
        private readonly Object wirelessActiveCommandLockObject = new Object();
        private readonly Object parallelActiveCommandLockObject = new Object();
        private readonly Object syncRoot = new Object();
        #endregion private Fields

        #region private Functions

        /// <summary>
        /// Handles gettting trunkstatus based on the mac address and instance numbers
        /// </summary>
        private Status getTrunkStatus(DataTypes.Command cmdResponse)
        {
            Status status = Status.Success;

            // An error element is thrown rather than returned, so it reaches the caller's general
            // catch and is only traced there, not failed.
            if (cmdResponse.ElemType == DataTypes.Command.CommandElements.CmdErrElem)
            {
                AgentLog.WriteTrace(className, "getTrunkStatus", AgentString.Get("Trace0080"));
                String message = ((Status)Enum.Parse(typeof(Status), cmdResponse.CmdError.Code.ToString())).ToString();
                AgentLog.WriteError(className, "getTrunkStatus", string.Format(AgentString.Get("Err0147"), message));
                throw new AgentException(message);
            }

            try
            {
                CommandParameter[] paramList = cmdResponse.Parameters;
                AgentAssert.CheckCondition(paramList.Length != 0, "Invalid response received from SendCommand Function", 0);

                GarvevexList respParam = (GarvevexList)paramList[0].Value;

                AgentLog.WriteTrace(className, "getTrunkStatus", string.Format(AgentString.Get("Trace0041"), respParam.Count));

                int len = respParam.Count;

                // An empty reply drives two clocks: the retry clock measures the current wait, and
                // each time it reaches 60 seconds its span is added to the failure total and the
                // next request asks for a full status. For example, three empty waits of 60
                // seconds each bring the total to 180 and fail the running job.
                if (len == 0)
                {
                    //First we are going to determine if we received no trunk status because we are waiting
                    //for a response from a job it sent us we dont want to send another request until we get a response
                    //so we are going to skip updating the counter until we are ready so we can send a request.
                    // Just a note we never changed the data to make any decisions the only thing we update other than logging is the timer counter
                    if (trunkTimerRetryTime == DateTime.MinValue)
                        trunkTimerRetryTime = DateTime.Now;

                    TimeSpan ts = DateTime.Now - trunkTimerRetryTime;
                    AgentLog.WriteTrace(className, "getTrunkStatus", string.Format(AgentString.Get("Trace0042"), ts.TotalSeconds));

                    //We have hit our retry tolarance so now we need to update our counter so we can resend a slow packet
                    if (ts.TotalSeconds >= TRUNK_TIMER_RETRY_TIMEOUT)
                    {
                        AgentLog.WriteTrace(className, "getTrunkStatus", AgentString.Get("Trace0043"));

                        //It turns out our packet was not recieved so we are going to set our counters
                        //to have a smaller timeout that is more acurate of what the other system is waiting for
                        if (trunkTimerFailureTime == TimeSpan.MinValue)
                            trunkTimerFailureTime = ts;
                        else
                            trunkTimerFailureTime += ts;

                        //this resets our retry counter because we are switching to the lower value
                        trunkTimerRetryTime = DateTime.MinValue;

                        //indicates that we are requesting a slow update until we re able to find the master.
                        trunkRequestType = true;

                        AgentLog.WriteTrace(className, "getTrunkStatus", string.Format(AgentString.Get("Trace0044"), trunkTimerFailureTime.TotalSeconds));
                    }

                    //We have hit our failure tolarance so we are going to fail the commands because we didnt receive a response
                    if (trunkTimerFailureTime.TotalSeconds >= TRUNK_TIMER_FAILURE_TIMEOUT)
                    {
                        //Reset the counters so we can use them again
                        trunkTimerFailureTime = TimeSpan.MinValue;
                        trunkTimerRetryTime = DateTime.MinValue;
                        trunkRequestType = false;

                        AgentLog.WriteTrace(className, "getTrunkStatus", AgentString.Get("Trace0045"));

                        Command[] activeCommands = Commands.GetRunningCommands();

                        foreach (Command cmd in activeCommands)
                        {
                            AgentLog.WriteTrace(className, "getTrunkStatus", string.Format(AgentString.Get("Trace0046"), cmd.MacAddress, cmd.RouterMacAddress, cmd.InstanceNumber));
                        }

                        CommandHandler cmdHandler = GetActiveCommandHandler(activeCommands);

                        if (cmdHandler != null)
                        {
                            removeHandlerFromList(cmdHandler.ActiveCommands[0]);

                            RescheduleTimer();
                        }
                        else
                        {
                            AgentLog.WriteTrace(className, "getTrunkStatus", AgentString.Get("Trace0047"));
                        }
                    }
                }
                else
                {
                    //reset the retry counter since we got a response from the other side
                    trunkTimerRetryTime = DateTime.MinValue;
                    trunkTimerFailureTime = TimeSpan.MinValue;
                    trunkRequestType = false;

                    AgentLog.WriteTrace(className, "getTrunkStatus", AgentString.Get("Trace0048"));
                }

                var processedHandlers = new Dictionary<CommandHandler, List<Action<object>>>();

                for (int index = 0; index < len; index++)
                {
                    GarvevexList nodeVector = (GarvevexList)respParam[index];

                    AgentLog.WriteTrace(className, "getTrunkStatus", AgentString.Get("Trace0049"));

                    uint sessionId = Convert.ToUInt32(nodeVector[0].ToString());
                    ushort macAddress = Convert.ToUInt16(nodeVector[1].ToString());

                    GarvevexList succStatus = (GarvevexList)nodeVector[2];

                    LoadStatus loadStatus = (LoadStatus)Convert.ToUInt16(succStatus[0].ToString());

                    int opPercentage = Convert.ToUInt16(succStatus[1].ToString());
                    JalberioSystemStatus jalberioSystemStatus = (JalberioSystemStatus)Convert.ToUInt16(nodeVector[3].ToString());
                    GarvevexList commStatus = (GarvevexList)nodeVector[4];

                    int broken = Convert.ToUInt16(commStatus[0].ToString());
                    int mstp = Convert.ToUInt16(commStatus[1].ToString());
                    ushort type = Convert.ToUInt16(nodeVector[5].ToString());

                    uint? instanceNumber = null;

                    // The seventh element is optional; without it the entry carries no instance
                    // number and matching falls back to MAC address.
                    if (nodeVector.Count == 7)
                    {
                        GarvevexBACoid baCoid = new GarvevexBACoid(nodeVector[6].ToString());
						instanceNumber = baCoid.Instance;
                    }

                    CommandHandler taskHandler;
                    short operation;

                    getCommandHandlerForTrunkStatus(sessionId, macAddress, instanceNumber, loadStatus, out taskHandler, out operation);

                    if (taskHandler == null)
                    {
                        AgentLog.WriteError(className, "getTrunkStatus", string.Format(AgentString.Get("Err0139"), sessionId, macAddress, loadStatus, opPercentage, jalberioSystemStatus, broken, mstp, type));
                    }
                    else if(!taskHandler.TrunkStatusProcessing || processedHandlers.ContainsKey(taskHandler))
                    {
                        AgentLog.WriteTrace(className, "getTrunkStatus", AgentString.Get("Trace0050"));

                        var taskInvoker = taskHandler.ProcessTrunkStatusResponse(this, sessionId, macAddress, instanceNumber, loadStatus, opPercentage, jalberioSystemStatus, broken, mstp, type, operation);

                        if (!processedHandlers.ContainsKey(taskHandler))
                        {
                            processedHandlers[taskHandler] = new List<Action<object>>();
                        }
                        processedHandlers[taskHandler].Add(taskInvoker);
                    }
                    else
                    {
                        AgentLog.WriteTrace(className, "getTrunkStatus", String.Format(AgentString.Get("Trace0086"), macAddress));
                    }
                }

                // The actions from ProcessTrunkStatusResponse run only after every entry has been
                // matched, so all entries for a handler are gathered before any of them acts, and
                // the handler's flag is cleared once its batch has run.
                foreach (var cmdTasks in processedHandlers)
                {
                    foreach (var task in cmdTasks.Value)
                    {
                        task(null);
                    }

                    cmdTasks.Key.TrunkStatusProcessing = false;
                }
            }
            catch (Exception e)
            {
                AgentLog.WriteError(className, "getTrunkStatus", e.ToString());
                return Status.Error;
            }

            return status;
        }

        /// <summary>
        /// Function to provide a command handle using which the layer erver will be invoked
        /// mac address
        /// session id
        /// laod status
        /// </summary>
        /// <param name="sessionId"></param>
        /// <param name="macAddress"></param>
        /// <param name="instanceNumber"></param>
        /// <param name="loadStatus"></param>
        /// <param name="taskHandler"></param>
        /// <param name="operation"></param>
        private void getCommandHandlerForTrunkStatus(uint sessionId, ushort macAddress, uint? instanceNumber, LoadStatus loadStatus,
            out CommandHandler taskHandler, out short operation)
        {
            taskHandler = null;
            operation = -1;

            // NotApplicable entries never resolve to a handler, so the caller logs them as
            // unmatched.
            lock (syncRoot)
            if (loadStatus != LoadStatus.NotApplicable)
            {
                foreach (CommandHandler cmdHandler in cmdHandlers)
                {
                    if (cmdHandler.SessionId == sessionId)
                    {
                        var upperBound = cmdHandler.ActiveCommands.GetUpperBound(0);

                        for (short cmdIndex = 0; cmdIndex <= upperBound; cmdIndex++)
                        {
                            // A trunk entry without an instance number is matched by MAC address;
                            // one with an instance number is matched by instance only, so MAC is
                            // ignored in that case. The first matching command wins.
                            var command = cmdHandler.ActiveCommands[cmdIndex];

                            if (!instanceNumber.HasValue)
                            {
                                if (macAddress != command.MacAddress)
                                    continue;

                                taskHandler = cmdHandler;
                                operation = (short)command.Operation;

                                return;
                            }
                            else if (instanceNumber == command.InstanceNumber)
                            {
                                taskHandler = cmdHandler;
                                operation = (short)command.Operation;

                                return;
                            }
                        }
                    }
                }
            }       
        }

        /// <summary>
        /// Checks the commands that have upload/download in progress if one of those commands doesnt have a count indicating that 
        /// we have committed blocks then we know a device is doing a full status request
        /// </summary>
        /// <returns></returns>
        private bool RequiresFullTrunkStatus()
        {
            // A full trunk status is requested while any handler has not yet reported being ready
            // for its next block.
            lock (syncRoot)
            {
                return cmdHandlers.Any(cmdHandler => !cmdHandler.HasReadyForNextBlock);
            }
        }

        /// <summary>
        /// Determines whether any operations are in progress based on whether a command is running or transfering
        /// In our sync we update the new timeinterval
        /// </summary>
        /// <returns></returns>
        private double newTimeInterval()
        {
            double interval = -1;

            try
            {
                // While a load is in progress the method returns -1, and RescheduleTimer then
                // leaves the manager timer off.
                if (!Commands.LoadActivityInProgress())
                {
                    Command command = Commands.GetFirstCommandToActivate();

                    if (command != null)
                    {
                        TimeSpan span = command.ScheduledDate.Subtract(DateTime.Now);
                        double emaInterval = span.TotalMilliseconds;

                        // A command whose scheduled time has already passed gets 1 ms, because the
                        // timer needs a positive interval.
                        if (emaInterval < 1) // positive value must be > 0
                            emaInterval = 1;

                        // The timer cannot wait longer than Int32.MaxValue ms; a later command is
                        // re-evaluated when this wait ends.
                        if (emaInterval > int.MaxValue)
                            emaInterval = int.MaxValue;

                        interval = emaInterval;
                    }

                    // An interval of 1 counts as busy, so isBusy is kept set; -1 (nothing to run)
                    // or any other wait clears it.
                    if (interval != 1)
                    {
                        isBusy = false;
                        AgentLog.WriteInfo(className, "newTimeInterval", AgentString.Get("Trace0051"));
                    }
                }
            }
            catch (Exception e)
            {
                AgentLog.WriteError(className, "newTimeInterval", e.ToString());
            }
            return interval;
        }

        /// <summary>
        /// Determines various commands to activate based on various conditions.
        /// </summary>
        private void activateCommand(object source, ElapsedEventArgs e)
        {
            Command[] activeCommands = null;
            List<Command> commands = null;

            try
            {
                AgentLog.WriteTrace(className, "ActivateCommand", AgentString.Get("Trace0052"));

                Command cmd = Commands.GetFirstCommandToActivate();

                if (cmd != null)
                {
                    if (cmd.ScheduledDate > DateTime.Now)
                    {
                        RescheduleTimer();
                        return;
                    }

                    if (cmd.Operation == OperationType.TransferMainCodeToDevice || cmd.Operation == OperationType.TransferMainAndRadioCodeToDevice ||
                        cmd.Operation == OperationType.TransferRadioCodeToDevice || cmd.Operation == OperationType.SimultaneousMainAndRadioTransferToDevice ||
                        cmd.Operation == OperationType.SeededMainAndRadioTransferToDevice)
                    {
                        // get commands for multicast
                        activeCommands = Commands.GetMulticastCommands(cmd);
                    }
                    else
                    {
                        activeCommands = Commands.GetInterleavedCommands(cmd);
                    }

                    // Null from the multicast or interleave lookup is passed on as is; only an
                    // empty array falls back to the single first command.
                    if (activeCommands != null && activeCommands.Length == 0)
                    {
                        activeCommands = new Command[1];
                        activeCommands[0] = cmd;
                    }

                    // activeCommands may be a subset of commands due to interleaving, check the return value
                    Commands.GetCommandsToActivate(activeCommands, ref commands);

                    if (commands.Any())
                    {
                        /**
                         * processFirstCommand is locked for each operation, this is required since DL main code and IA Main/Radio code must be serial
						 * processWirelessCommands is locked for all wireless commands to ensure seeded transfers are serial since they take extra processing to determine 
						 * which retry to do 
                         * all others are done in parallel with the requests sent out in parallel and the responses being processed in parallel
                         * Download Main and IA Main/Radio upload main must be serial due to the conflict with the main code's download index (which is serial)
                         */
                        if(cmd.Operation == OperationType.TransferMainCodeToDevice || cmd.Operation == OperationType.TransferMainAndRadioCodeToDevice)
                        {
                            AgentLog.WriteTrace(className, "activateCommand", string.Format(AgentString.Get("Trace0053"), commands.Count));
                            var commandsArray = commands.ToArray();
                            lock (mainActiveCommandLockObject)
                            {
                                ProcessFirstCommand(commandsArray, cmd);
                            }
                        }
                        else if(cmd.Operation == OperationType.SimultaneousMainAndRadioTransferToDevice || cmd.Operation == OperationType.SeededMainAndRadioTransferToDevice)
                        {
                            AgentLog.WriteTrace(className, "activateCommand", string.Format(AgentString.Get("Trace0053"), commands.Count));
                            var wirelessCommands = commands.ToArray();
                            lock(wirelessActiveCommandLockObject)
                            {
                                ProcessWirelessCommands(wirelessCommands, cmd);
                            }
                        }
                        else
                        {
                            // Each remaining command gets its own handler, and the lock is taken
                            // per command, not across the loop.
                            foreach (var command in commands)
                            {
                                lock(parallelActiveCommandLockObject)
                                {
                                    ProcessFirstCommand(new[] { command }, command);
                                }
                            }
                        }
                    }
                    else
                    {
                        AgentLog.WriteTrace(className, "activateCommand", AgentString.Get("Trace0055"));
                    }
                }
            }
            catch (Exception exception)
            {
                AgentLog.WriteError(className, "activateCommand", exception.ToString());
            }
        }

        private void ProcessFirstCommand(Command[] commands, Command command)
        {
            // Only the first command is checked against running handlers; if it is already
            // running, the whole batch is dropped.
            if (cmdHandlerAlreadyExists(commands[0]))
            {
                AgentLog.WriteTrace(AgentString.Get("Trace0054"));
                return;
            }
            processActiveCommands(commands, command.Operation);
        }

        private void ProcessWirelessCommands(Command[] commands, Command command)
        {
            if (cmdHandlerAlreadyExists(commands[0]))
            {
                AgentLog.WriteTrace(AgentString.Get("Trace0054"));
                return;
            }
            List<ushort> panIds = new List<ushort>();
            List<ushort> countPerPanId = new List<ushort>();
            // This tallies commands per PAN id, keeping the two lists in step by index.
            for (int index = 0; index < commands.Length; index++)
            {
                bool found = false;
                for (int panIndex = 0; panIndex != panIds.Count; panIndex++)
                {
                    if (panIds[panIndex] == commands[index].PanId)
                    {
                        found = true;
                        countPerPanId[panIndex]++;
                    }
                }
                if (!found)
                {
                    panIds.Add(commands[index].PanId);
                    countPerPanId.Add(1);
                }
            }
            // The largest PAN groups come first, which in the seeded path gives them the earlier
            // indices.
            SortPanIdsByCount(panIds, countPerPanId);

            if (command.Operation == OperationType.SimultaneousMainAndRadioTransferToDevice)
            {
                ProcessSimultaneousPanCommands(commands, command, panIds);
            }
            else
            {
                ProcessSeededCommands(commands, command, panIds, countPerPanId);
            }
        }

        /// <summary>
        /// A selection-style swap sort, descending by count, that swaps both lists together so
        /// their positions stay paired. Ties keep no guaranteed order.
        /// </summary>
        private static void SortPanIdsByCount(List<ushort> panIds, List<ushort> countPerPanId)
        {
            for (int panIndex = 0; panIndex < panIds.Count - 1; panIndex++)
            {
                for (int panCycle = panIndex + 1; panCycle < panIds.Count; panCycle++)
                {
                    if (countPerPanId[panIndex] < countPerPanId[panCycle])
                    {
                        ushort temp;
                        temp = countPerPanId[panIndex];
                        countPerPanId[panIndex] = countPerPanId[panCycle];
                        countPerPanId[panCycle] = temp;

                        temp = panIds[panIndex];
                        panIds[panIndex] = panIds[panCycle];
                        panIds[panCycle] = temp;
                    }
                }
            }
        }

        private void ProcessSimultaneousPanCommands(Command[] commands, Command command, List<ushort> panIds)
        {
            foreach (ushort panId in panIds)
            {
                // A PAN already at the configured queue depth gets no new transfers; otherwise
                // seeds are started until the active count reaches it.
                int activePanIdCommandCount = Commands.GetPanIdActiveCount(panId);
                if (activePanIdCommandCount != Configuration.PANQueue)
                {
                    foreach (Command cmd in commands)
                    {
                        if (panId == cmd.PanId)
                        {
                            cmd.DownloadType = 1; // seed
                            Command [] activeCommands = { cmd };
                            processActiveCommands(activeCommands, command.Operation);

                            // The check is equality, so if the active count already exceeds
                            // PANQueue the loop does not stop early.
                            if (++activePanIdCommandCount == Configuration.PANQueue)
                                break;
                        }
                    }
                }
            }
        }

        private void ProcessSeededCommands(Command[] commands, Command command, List<ushort> panIds, List<ushort> countPerPanId)
        {
            for (int panIndex = 0; panIndex != panIds.Count; panIndex++)
            {
                int seedValue;
                // restrict more seeded transfers for lower id panids, this will help move them as quickly as possible
                if (panIndex < 9 - panIds.Count)
                {
                    seedValue = Configuration.PANseed;
                }
                else
                {
                    seedValue = 1;
                }

                // The router address is 120 plus the low three bits of the PAN id, so PAN ids that
                // differ only above those bits share one router.
                GarvevexItem node = new GarvevexItem() { Reference = new MstpReference((ushort)(120 + (panIds[panIndex] & 7)), DictionaryEnumHelper.AsUShort(ClassId.VGJRouterObject), 0x3fffff) };
                node.PropertyList = 2057.ToString();
                object[] request = { node };
                object response = RequestQueue.Instance.CreateRequest(FunctionId.MultipleReadProperty, node.Reference, request, new TimeSpan(0, 0, 30));
                int interleavedLeftoverDevice = 0;
                int interleavedSeededDevice = -1;
                ushort mostAssociatedAddress = 0;
                ushort secondMostAssociatedAddress = 0;
                int mostAssociatedCount = -1;
                int secondMostAssociatedCount = -1;

                // When the router table is read, seeds go to the two devices with the most
                // associations. When the read fails and the seed count is 2, the first and middle
                // commands of the PAN are seeded by position instead.
                if (response is GarvevexItems)
                {
                    List<DeviceZigBeeData> deviceZigBeeData = ParseDeviceZigBeeData(commands, response);
                    CalculateDeviceAssociations(deviceZigBeeData);

                    if (deviceZigBeeData.Count < 2)
                    {
                        AddOfflineDevices(commands, deviceZigBeeData);
                    }

                    foreach (DeviceZigBeeData deviceData in deviceZigBeeData)
                    {
                        // A new highest count pushes the previous highest down to second place,
                        // but only when that previous count is greater than the current second.
                        if (deviceData.Associations > mostAssociatedCount)
                        {
                            if (mostAssociatedCount > secondMostAssociatedCount)
                            {
                                secondMostAssociatedAddress = mostAssociatedAddress;
                                secondMostAssociatedCount = mostAssociatedCount;
                            }
                            mostAssociatedAddress = deviceData.MacAddress;
                            mostAssociatedCount = deviceData.Associations;
                        }
                        else if (deviceData.Associations > secondMostAssociatedCount)
                        {
                            secondMostAssociatedAddress = deviceData.MacAddress;
                            secondMostAssociatedCount = deviceData.Associations;
                        }
                    }
                    // After a successful read the positional picks are turned off, so only the
                    // association-based picks seed.
                    interleavedLeftoverDevice = interleavedSeededDevice = -1;
                    if (seedValue == 1)
                        secondMostAssociatedAddress = 0; // this is just as a tiebreaker
                }
                else if (seedValue == 2 && countPerPanId[panIndex] > 1)
                {
                    interleavedSeededDevice = countPerPanId[panIndex] / 2;
                }
                // Every non-seed command is added to the leftovers, however many seeds are picked.
                List<Command> leftovers = new List<Command>();

                int commandIndex = 0;
                foreach (Command cmd in commands)
                {
                    if (panIds[panIndex] == cmd.PanId)
                    {
                        if (commandIndex == interleavedLeftoverDevice || 
                            commandIndex == interleavedSeededDevice || 
                            cmd.MacAddress == mostAssociatedAddress || 
                            cmd.MacAddress == secondMostAssociatedAddress)
                        {
                            cmd.DownloadType = 1;
                            processActiveCommands(new[] { cmd }, command.Operation);
                        }
                        else
                        {
                            // Leftovers get download type 3 when the configured ZigBee code is
                            // "main" and 2 otherwise; seeds always get 1.
                            if (Configuration.ZigBeeCode == "main")
                            {
                                cmd.DownloadType = 3;
                            }
                            else
                            {
                                cmd.DownloadType = 2;
                            }
                            leftovers.Add(cmd);
                        }
                        commandIndex++;
                    }
                }
                if (leftovers.Count > 0)
                {
                    // All leftovers in a PAN share one handler, started after that PAN's seeds.
                    processActiveCommands(leftovers.ToArray(), command.Operation);
                }
            }
        }

        private static List<DeviceZigBeeData> ParseDeviceZigBeeData(Command[] commands, object response)
        {
            List<DeviceZigBeeData> deviceZigBeeData = new List<DeviceZigBeeData>();
            // Only the first attribute of the first item is read; entry element 5 is the device
            // MAC and element 4 is its radio address.
            GarvevexList routerTable = (GarvevexList)(((GarvevexItem)((GarvevexItems)response)[0]).ReadObject.Attributes[0].Value);

            for (int routerTableAttributeIndex = 0; routerTableAttributeIndex < routerTable.Count; routerTableAttributeIndex++)
            {
                GarvevexList routerTableEntry = (GarvevexList)routerTable[routerTableAttributeIndex];
                ushort deviceAddress = (ushort)(uint)routerTableEntry[5];

                foreach (Command command in commands)
                {
                    if (command.MacAddress == deviceAddress)
                    {
                        deviceZigBeeData.Add(new DeviceZigBeeData((uint)routerTableEntry[4], deviceAddress));
                        break;
                    }
                }
            }
            return deviceZigBeeData;
        }

        private static void CalculateDeviceAssociations(List<DeviceZigBeeData> deviceZigBeeData)
        {
            foreach (DeviceZigBeeData deviceAddress in deviceZigBeeData)
            {
                // A device with radio address 0 gets no associations. Each device whose checked
                // address equals this one adds 1, and each device linked one level further adds
                // another 1.
                if (deviceAddress.RadioAddress != 0)
                {
                    foreach (DeviceZigBeeData devicePossibleAssociation in deviceZigBeeData)
                    {
                        if (deviceAddress.RadioAddress == DeviceAnalysis.CheckAddr(devicePossibleAssociation.RadioAddress))
                        {
                            deviceAddress.Associations++;
                            foreach (DeviceZigBeeData deviceTertiary in deviceZigBeeData)
                            {
                                if (devicePossibleAssociation.RadioAddress == DeviceAnalysis.CheckAddr(deviceTertiary.RadioAddress))
                                {
                                    deviceAddress.Associations++;
                                }
                            }
                        }
                    }
                }
            }
        }

        private static void AddOfflineDevices(Command[] commands, List<DeviceZigBeeData> deviceZigBeeData)
        {
            foreach (Command command in commands)
            {
                // Here "found" means "absent from the list". Missing commands are added with radio
                // address 0xffff so they can still be picked as seeds.
                bool found = true;
                foreach (DeviceZigBeeData dev in deviceZigBeeData)
                {
                    if (dev.MacAddress == command.MacAddress)
                    {
                        found = false;
                        break;
                    }
                }
                if (found)
                {
                    deviceZigBeeData.Add(new DeviceZigBeeData(0xffff, command.MacAddress));
                }
            }
        }

        private void processActiveCommands(Command[] activeCommands, OperationType operation)
        {
            // isBusy flag is currently used in newTimeInterval() and in OnManagerTimer()
            isBusy = true;
            CommandHandler cmdHandler = null;

            // Operations not listed here create no handler and are silently ignored, but isBusy is
            // still set.
            switch (operation)
            {
                case OperationType.TransferBootCodeToDevice:
                case OperationType.TransferMainCodeToDevice:
                case OperationType.TransferApplicationToDevice:
                case OperationType.TransferMainAndRadioCodeToDevice:
                case OperationType.SimultaneousMainAndRadioTransferToDevice:
                case OperationType.TransferRadioCodeToDevice:
                case OperationType.SeededMainAndRadioTransferToDevice:
                case OperationType.TransferToDeviceInBackground:
                {
                    cmdHandler = new DownloadAgent(activeCommands, loadManagerReference);
                    addHandlerToList(cmdHandler);                
                    trunkTimerRetryTime = DateTime.MinValue;
                    trunkTimerFailureTime = TimeSpan.MinValue;
                    cmdHandler.LoadReferenceChangeEvent += loadReferenceChanged;
                    cmdHandler.OperationCompleteEvent += operationComplete;
                    break;
                }

                case OperationType.TransferApplicationToComputer:
                {
                    cmdHandler = new UploadAgent(activeCommands, loadManagerReference);
                    addHandlerToList(cmdHandler);                
                    trunkTimerRetryTime = DateTime.MinValue;
                    trunkTimerFailureTime = TimeSpan.MinValue;
                    cmdHandler.LoadReferenceChangeEvent += loadReferenceChanged;
                    cmdHandler.OperationCompleteEvent += operationComplete;
                    break;
                }
            }

            if (cmdHandler != null)
            {
                cmdHandler.Activate();
            }
        }

        /// <summary>
        /// Method used to check if command is running for the sent in command
        /// </summary>
        private bool cmdHandlerAlreadyExists(Command command)
        {
            lock (syncRoot)
            {
                return cmdHandlers.Any(cmdHandler => cmdHandler.isEqualTo(command));
            }
        }

        /// <summary>
        /// Add Command Handler to list
        /// </summary>
        private void addHandlerToList(CommandHandler cmdHandler)
        {
            lock (syncRoot)
            {
                // The trunk timer is started by the first handler and stopped when the list
                // empties.
                if(!cmdHandlers.Any())
                {
                    //We have added our first command so turn our trunk status on
                    trunkTimer.Enabled = true;

                    AgentLog.WriteTrace(className, "addHandlerToList", AgentString.Get("Trace0056"));
                }

                AgentLog.WriteTrace(className, "addHandlerToList", string.Format(AgentString.Get("Trace0057"), cmdHandler.ActiveCommands[0].MacAddress, cmdHandler.ActiveCommands[0].InstanceNumber));
                AgentLog.WriteTrace(className, "addHandlerToList", String.Format("SessionId {0}", cmdHandler.SessionId.ToString()));
                foreach (Command command in cmdHandler.ActiveCommands)
                {
                    AgentLog.WriteTrace(className, "addHandlerToList", String.Format("ActiveCommand MacAddress={0} PanId={1} Instance Number={2} CommandId={3}", command.MacAddress.ToString(), command.PanId.ToString(), command.InstanceNumber.ToString(), command.CommandID.ToString()));
                }

                cmdHandlers.Add(cmdHandler);
            }
        }

        /// <summary>
        /// Remove Command Handler from list
        /// </summary>
        private void removeHandlerFromList(Command command)
        {
            // Removal locks on syncRoot, so it is serialized with addHandlerToList.
            lock (syncRoot)
            {
                for (int count = 0; count < cmdHandlers.Count; count++)
                {
                    CommandHandler cmdHandler = cmdHandlers[count];

                    // The loop does not step back after RemoveAt, so the handler right after a
                    // removed one is skipped in this pass.
                    if (cmdHandler.isEqualTo(command))
                    {
                        // The commands are marked deleted before the handler is dropped so the
                        // command table removes them.
                        SetCommandsToDeleted(cmdHandler);
                        try
                        {
                            if (cmdHandler.ActiveCommands.GetLength(0) > 0)
                            {
                                AgentLog.WriteTrace(className, "removeHandlerFromList", string.Format(" MacAddress={0} Instance Number={1} SessioId={2}", cmdHandler.ActiveCommands[0].MacAddress.ToString(), cmdHandler.ActiveCommands[0].InstanceNumber.ToString(), cmdHandler.SessionId.ToString()));
                            }
                        }
                        catch
                        {
                        }

                        //We dont care what we are removing we just need to be able to find the one of a list
                        //commands that matches
                        cmdHandlers.RemoveAt(count);

                        AgentLog.WriteTrace(className, "removeHandlerFromList", string.Format(AgentString.Get("Trace0070"), count));
                    }
                }
            }

            if(!cmdHandlers.Any())
            {
                AgentLog.WriteTrace(className, "removeHandlerFromList", AgentString.Get("Trace0069"));

                //We have removed all the commands no need to take up memory by requesting trunk status
                trunkTimer.Enabled = false;
            }
        }

        /// <summary>
        /// Remove all command handlers from the list once all commands are cmoplete
        /// </summary>
        private void CleanHandlerList()
        {
            lock (syncRoot)
            {
                // This walks backwards so RemoveAt does not shift handlers not yet visited. A
                // handler is removed only when every one of its commands is detached from the
                // table.
                for (int count = cmdHandlers.Count - 1; count >= 0; count--)
                {
                    CommandHandler cmdHandler = cmdHandlers[count];

                    //go through each of the commands in the command handler and decide
                    // if we should remove the command handler from the list becaue no command is left in the
                    // command table..was causing timeouts and problems with commands at the end.
                    bool remove = true;

                    foreach (Command command in cmdHandler.ActiveCommands)
                    {
                        if (command.RowState != DataRowState.Detached)
                        {
                            remove = false;
                            break;
                        }
                    }
                    if (remove)
                    {
                        cmdHandlers.RemoveAt(count);
                        AgentLog.WriteTrace(className, "CleanHandlerList", string.Format(AgentString.Get("Trace0070"), count));
                    }
                }
            }

            if(!cmdHandlers.Any())
            {
                AgentLog.WriteTrace(className, "CleanHandlerList", AgentString.Get("Trace0069"));

                //We have removed all the commands no need to take up memory by requesting trunk status
                trunkTimer.Enabled = false;
            }
        }

        /*
         * Set the Status of the command to deleted when we needed to remove the command handler from the list
         * so it will be removed from the table
         */
        private void SetCommandsToDeleted(CommandHandler cmdHandler)
        {
            foreach (Command cmd in cmdHandler.ActiveCommands)
            {
                Commands.SetCommandDeleted(cmd); 
            }
        }

        /// <summary>
        /// Finds the command handler running the given commands and marks those commands as failed
        /// </summary>
        private CommandHandler GetActiveCommandHandler(Command[] commands)
        {
            lock (syncRoot)
            foreach (CommandHandler cmdHandler in cmdHandlers)
            {
                var upperBound = cmdHandler.ActiveCommands.GetUpperBound(0);

                for (short cmdIndex = 0; cmdIndex <= upperBound; cmdIndex++)
                {
                    var command = cmdHandler.ActiveCommands[cmdIndex];

                    // A handler matches when any of its commands agrees with the first given
                    // command on MAC, router MAC, instance, operation and scheduled date. Every
                    // given command is then marked failed through that handler.
                    if (commands[0].MacAddress == command.MacAddress &&
                        commands[0].RouterMacAddress == command.RouterMacAddress &&
                        commands[0].InstanceNumber == command.InstanceNumber &&
                        commands[0].Operation == command.Operation &&
                        commands[0].ScheduledDate == command.ScheduledDate)
                    {
                        foreach (Command failedCommand in commands)
                        {
                            cmdHandler.updateActiveCommands(failedCommand.MacAddress, failedCommand.InstanceNumber, "StatusMessage", AgentString.Get("CommandStateText.Failed"));
                            cmdHandler.updateActiveCommands(failedCommand.MacAddress, failedCommand.InstanceNumber, "StatusEnumValue", LoadAction.Failed);
                            cmdHandler.updateActiveCommands(failedCommand.MacAddress, failedCommand.InstanceNumber, "State", CommandState.Failed);
                            cmdHandler.updateActiveCommands(failedCommand.MacAddress, failedCommand.InstanceNumber, "OperationPhase", OperationPhase.OperationComplete);
                        }

                        return cmdHandler;
                    }
                }
            }

            return null;
        }

        #region Accessors

        internal CommandTable Commands
        {
            get
            {
                return commandTable;
            }
        }

        #endregion Accessors

        #region Callback Functions

        private void operationComplete(object sender, OperationCompleteEventArgs e)
        {
            Commands.ProcessCompletedCommands(e.ActiveCommands);

            // An empty completion list means the handler cannot be identified, so every handler
            // with all commands detached is swept instead.
            if (e.ActiveCommands.Length == 0)
                CleanHandlerList();
            else
                removeHandlerFromList(e.ActiveCommands[0]);

            RescheduleTimer();
        }

        private void loadReferenceChanged(object sender, OperationCompleteEventArgs e)
        {
            // A null reference is ignored, so the last known load manager stays in use.
            if (e.Reference != null)
            {
                loadManagerReference = e.Reference;
            }
        }

        /// <summary>
        /// Call back function triggered by SynchronizationAgent.Disconnect() event, which in turn is activated by connection agent.
        /// This function will be executed at the time of disconnect to do the required cleanup
        /// </summary>
        private void onConnectionAgentDisconnect(object sender, EventArgs e)
        {
            String msg = string.Format(AgentString.Get("Err0149"), AgentString.Get("ConnectionDropped"));

            // A disconnect fails every command, cleans up and drops all handlers, and clears the
            // load reference, so trunk polls return early until loadReferenceChanged supplies a
            // new one.
            Commands.UpdateAll(CommandState.Failed, msg, OperationPhase.OperationComplete, true);

            lock (syncRoot)
            {
                cmdHandlers.ForEach(cmdHandler => cmdHandler.CleanUp());
                cmdHandlers.Clear();
            }

            trunkTimer.Enabled = false;

            loadManagerReference = null;

            RescheduleTimer();
        }

        private void abortComplete(object sender, OperationCompleteEventArgs e)
        {
            InitializeTimer();
        }

        #endregion Callback Functions

        private void InitializeTrunkTimer()
        {
            trunkTimer = new Timer
            {
                AutoReset = true,
                Enabled = false,
                Interval = Configuration.TrunkTimerInterval
            };
            trunkTimer.Elapsed += activateTrunkStatus;
        }

        private void activateTrunkStatus(object sender, ElapsedEventArgs e)
        {
            // acquire lock or return if statusTimer_Elapsed is still executing
            if (!System.Threading.Monitor.TryEnter(trunkResponseMonitor))
            {
                AgentLog.WriteTrace(className, "activateTrunkStatus", AgentString.Get("Trace0073"));
                return;
            }

            try
            {
                if (loadManagerReference == null)
                {
                    return;
                }

                AgentLog.WriteTrace(className, "activateTrunkStatus", "Calling GetTrunkStatus()");

                DataTypes.Command command = new DataTypes.Command();

                // Command id 231 is the trunk status request; its single boolean parameter selects
                // a full status.
                command.ID = 231; //GetTrunkStatus

                CommandParameter[] param = new CommandParameter[1];

                param[0] = new CommandParameter();

                bool fullTrunkStatus = trunkRequestType || RequiresFullTrunkStatus();

                param[0].Value = fullTrunkStatus;

                AgentLog.WriteTrace(className, "activateTrunkStatus", string.Format(AgentString.Get("Trace0037"), fullTrunkStatus.ToString()));

                command.Parameters = param;

                object[] reqArray = { command };

                AgentLog.WriteTrace(className, "activateTrunkStatus", AgentString.Get("Trace0038"));
                DataReference dataReference = loadManagerReference;
                // On a ZigBee connection the request goes to a fixed download manager reference
                // instead of the load manager.
                if (ConnectionAgent.Instance.ConnectionType == CommunicationType.ZIGBEE)
                {
                    dataReference = new FullyQualifiedReference("ZB:ZB/Zigbee DL.DownloadManager");
                }
                try
                {
                    object response = RequestQueue.Instance.CreateRequest(FunctionId.SendCommand, dataReference, reqArray, new TimeSpan(0, 2, 0));

                    DataTypes.Command cmdResponse = response as DataTypes.Command;

                    if (cmdResponse != null)
                    {
                        AgentLog.WriteTrace(className, "activateTrunkStatus", AgentString.Get("Trace0039"));
                        // Only a non-Success result from parsing fails everything; a thrown error
                        // element is handled by the catch blocks below and only traced.
                        if (getTrunkStatus(cmdResponse) != Status.Success)
                        {
                            String message = string.Format(AgentString.Get("Err0149"), "invalid command response detected");
                            FailExistingCommand(message);
                        }

                        AgentLog.WriteTrace(className, "activateTrunkStatus", AgentString.Get("Trace0080"));
                    }
                    else
                    {
                        StatusResult statusResult = response as StatusResult;

                        if (statusResult != null)
                        {
                            // A failed status code fails every command and handler, not only the
                            // ones that were polled.
                            if (statusResult.Code != Status.Success)
                            {
                                String message = statusResult.Code.ToString();

                                String msg = string.Format(AgentString.Get("Err0149"), message);

                                FailExistingCommand(msg);

                            }
                            AgentLog.WriteTrace(className, "activateTrunkStatus", AgentString.Get("Trace0080"));
                        }
                        else
                        {
                            AgentLog.WriteTrace(className, "activateTrunkStatus", "Unrecognized CreateRequest Response");
                        }
                    }
                    return;
                }
                catch (ApplicationException appEx)
                {
                    AgentLog.WriteTrace(className, "activateTrunkStatus", "ApplicationException: " + appEx.ToString());
                    if (appEx.InnerException != null)
                    {
                        AgentLog.WriteTrace(className, "activateTrunkStatus", "InnerException: " + appEx.InnerException.ToString());
                    }

                    return;
                }
                catch (Exception ex)
                {
                    AgentLog.WriteTrace(className, "activateTrunkStatus", "Exception: " + ex.ToString());
                    return;
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(trunkResponseMonitor);
            }
        }

        internal void FailExistingCommand(String errText)
        {
            //Send the commands right now they dont need to be locked since we are going to fail
            //the commands for the failure
            Commands.UpdateAll(CommandState.Failed, errText, OperationPhase.OperationComplete, true);

            //The request did not work so we are going to clean up the handlers
            //If we dont do this the locks will never be released and the sync agent will not
            //continue to get commands
            lock (syncRoot)
            {
                cmdHandlers.ForEach(cmdHandler => cmdHandler.CleanUp());
                // All handlers are cleared and the trunk timer is stopped before rescheduling, so the
                // manager timer can pick the next queued command.
                cmdHandlers.Clear();
            }

            AgentLog.WriteTrace(className, "activateTrunkStatus", AgentString.Get("Trace0069"));

            //We have removed all the commands no need to take up memory by requesting trunk status
            trunkTimer.Enabled = false;

            RescheduleTimer();
        }
        #endregion private Functions

        #endregion private

        #region internal

        internal Manager(CommandTable commandTable)
        {
            this.commandTable = commandTable;

            // The load manager reference starts from the connection's address and can later be
            // replaced by handler events.
            string dataAccessAddress = ConnectionAgent.Instance.GetAddressReference();

            loadManagerReference = new FullyQualifiedReference(dataAccessAddress);

            InitializeTrunkTimer();

            ConnectionAgent.Instance.Disconnected += onConnectionAgentDisconnect;
        }

        /// <summary>
        /// Initializes timer and starts shutting down any running commands.
        /// </summary>
        internal void Initialize()
        {
            // When transfers are running, the manager timer is started only after the abort
            // completes, through abortComplete.
            if (isBusy)
            {
                AbortActiveCommands();
            }
            else
            {
                InitializeTimer();
            }
        }

        /// <summary>
        /// Initializes manager timer.
        /// </summary>
        internal void InitializeTimer()
        {
            lock (syncRoot)
            {
                // A new timer is created on every call, and Elapsed is attached after
                // RescheduleTimer. That is safe here because the lock is held and the timer cannot
                // raise before the subscription.
                managerTimer = new Timer();
                // The timer is one-shot; every activation must be followed by a reschedule.
                managerTimer.AutoReset = false;

                RescheduleTimer();

                // subscribe for event raised by timer
                managerTimer.Elapsed += activateCommand;

            }
        }

        /// <summary>
        /// Function called at the end of the processing of each command, 
        /// This function resets the timer to a new time interval and reinitializes the Timer object
        /// </summary>
        internal void RescheduleTimerIfNotBusy()
        {
            if (!isBusy)
            {
                RescheduleTimer();
            }
        }

        internal void RescheduleTimer()
        {
            lock (syncRoot)
            {
                // turn off the manager timer while the next interval is determined
                managerTimer.Enabled = false;

                // get new timer interval
                double interval = this.newTimeInterval();

                // reschedule next timer event, there is no point in scheduling timer with a negative value
                if (interval > 0)
                {
                    managerTimer.Interval = interval;
                    managerTimer.Enabled = true;
                    AgentLog.WriteTrace(className, "RescheduleTimer", string.Format(AgentString.Get("Trace0035"), interval));
                }
            }
        }

        /// <summary>
        /// Aborts commands if active
        /// </summary>
        internal void AbortActiveCommands()
        {
            // tell the Command Agent to abort any commands still currently running
            // the command table will only return running commands
            Command command = Commands.GetFirstCommandToAbort();

            if (command != null)
            {
                // The abort handler is never added to cmdHandlers, so the trunk status poll does
                // not see it.
                CommandHandler cmdHandler = new CommandHandler(Commands.GetCommandsForMulticast(command), loadManagerReference);

                cmdHandler.Abort();

                // The completion event is subscribed after Abort is called; if the abort finishes
                // synchronously, abortComplete may never run.
                cmdHandler.AbortCompleteEvent += abortComplete;
            }
            else
            {
                // reinitialize timer because no commands to abort
                InitializeTimer();
            }
        }

        #endregion internal
    }
}
