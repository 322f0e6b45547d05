/*
 * Keeps the agent's queue of device commands in memory as a typed DataTable: one Command row per
 * scheduled operation on one device, keyed by an auto-numbered CommandID. Add inserts rows built
 * from a UserCommand; the selection methods query the rows with DataTable.Select filter strings to
 * pick what to activate next, to group commands for one transfer, and to check whether a device or
 * its router is busy. Rows are not removed directly: methods mark them Failed or Deleted and set
 * RowToBeDeleted, and a later DeleteCommands call removes only rows that are both finished and
 * flagged. GetMulticastCommands and ProcessCompletedCommands share uniqueDownloadGroupMacAddrs:
 * while that list holds MAC addresses, GetMulticastCommands returns null, and each completed
 * command in the list removes its own entry. Row updates lock either the table instance or the
 * CommandTable type object, and the download-group list has its own lock.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Data;
using System.Text;

using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.Communication;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;


namespace SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement
{
    /// <summary>
    /// Typed DataTable of Command rows. NewRowFromBuilder and GetRowType make NewRow build Command
    /// objects and make Select return arrays whose element type is Command, so every
    /// (Command[])Select(...) cast in this class depends on those two overrides.
    /// </summary>
    internal class CommandTable : DataTable
    {
        // Fields

        private readonly DataColumn columnOperation;
        /// <summary>
        /// Same enum type as Operation, but the table itself uses it only as the second sort key in
        /// GetFirstCommandToActivate, between scheduled date and product code.
        /// </summary>
        private readonly DataColumn columnOperationSort;
        /// <summary>
        /// Used in grouping filters, and in GetCommandsToActivate it is compared with 0xFF and then
        /// matched against other rows' MacAddress to see whether the router is busy.
        /// </summary>
        private readonly DataColumn columnRouterMacAddress;
        /// <summary>
        /// Matched against the connection's router MAC to drop or keep the router's own row, and
        /// against other rows to detect a device that already has work in progress.
        /// </summary>
        private readonly DataColumn columnMacAddress;
        private readonly DataColumn columnInstanceNumber;
        private readonly DataColumn columnNetworkNumber;
        private readonly DataColumn columnApplicationParams;
        /// <summary>
        /// Compared in GetFirstCommandToActivate to keep a device from being activated while
        /// another of its rows is in an activate phase; also part of the unique constraint.
        /// </summary>
        private readonly DataColumn columnDeviceGuid;
        private readonly DataColumn columnCommandID;
        /// <summary>
        /// Holds CommandState values; every selection filter writes them as integers, e.g.
        /// "State=&lt;int value of Waiting&gt;".
        /// </summary>
        private readonly DataColumn columnState;
        private readonly DataColumn columnStatusMessage;
        private readonly DataColumn columnStatusEnumValue;
        private readonly DataColumn columnProgress;
        private readonly DataColumn columnStartTime;
        private readonly DataColumn columnEndTime;
        /// <summary>
        /// Part of the unique constraint and the first sort key in every ordered query;
        /// GetCommandsForMulticast matches it exactly as text.
        /// </summary>
        private readonly DataColumn columnScheduledDate;
        /// <summary>
        /// Second or third sort key; it is quoted in filters, so equality is a string comparison
        /// under the table's invariant locale.
        /// </summary>
        private readonly DataColumn columnProductCode;
        /// <summary>
        /// GetFirstCommandToActivate looks for Activate or DuringActivate and
        /// LoadActivityInProgress for Media or DuringMedia in this column.
        /// </summary>
        private readonly DataColumn columnOperationPhase;
        private readonly DataColumn columnFECFileName;
        /// <summary>
        /// Counted per value by GetPanIdActiveCount and used to group EIA-852 downloads in
        /// GetMulticastCommands.
        /// </summary>
        private readonly DataColumn columnPanId;
        private readonly DataColumn columnDownloadType;
        private readonly DataColumn columnRowToBeDeleted;
        /// <summary>
        /// Filled lazily by SetRadioCodePrefixString the first time a row is grouped, so later
        /// groupings reuse the cached prefix.
        /// </summary>
        private readonly DataColumn columnRadioCodePrefix;
        private readonly DataColumn columnCurrentBackgroundFile;

        /// <summary>
        /// MAC addresses of the first group chosen by a seeded or simultaneous radio download when
        /// other prefixes or product codes are also waiting. While it is not empty,
        /// GetMulticastCommands returns null; ProcessCompletedCommands removes each address as its
        /// command completes.
        /// </summary>
        private List<int> uniqueDownloadGroupMacAddrs = new List<int>();
        /// <summary>
        /// Guards Add, Remove and Clear on uniqueDownloadGroupMacAddrs.
        /// </summary>
        private Object uniqueDownloadGroupMacListLock = new Object();

        // Constructors

        internal CommandTable() : base("CommandTable")
        {
            // AllowDBNull false with no default means the row must be filled in (by
            // Command.Initialize in Add) before Rows.Add, which otherwise throws.
            columnOperation = new DataColumn("Operation", typeof(OperationType));
            columnOperation.AllowDBNull = false;
            Columns.Add(columnOperation);

            columnOperationSort = new DataColumn("OperationSort", typeof(OperationType));
            columnOperationSort.AllowDBNull = false;
            Columns.Add(columnOperationSort);

            columnRouterMacAddress = new DataColumn("RouterMacAddress", typeof(UInt16));
            columnRouterMacAddress.AllowDBNull = false;
            Columns.Add(columnRouterMacAddress);

            // Holds an ApplicationParameters object per row; Add and ProcessCompletedCommands read
            // its UseBACoidAddressing flag to choose the log format.
            columnApplicationParams = new DataColumn("ApplicationParams", typeof(ApplicationParameters));
            columnApplicationParams.AllowDBNull = false;
            Columns.Add(columnApplicationParams);

            columnDeviceGuid = new DataColumn("DeviceGuid", typeof(String));
            columnDeviceGuid.AllowDBNull = false;
            Columns.Add(columnDeviceGuid);

            columnMacAddress = new DataColumn("MacAddress", typeof(UInt16));
            columnMacAddress.AllowDBNull = false;
            Columns.Add(columnMacAddress);

            columnInstanceNumber = new DataColumn("InstanceNumber", typeof(UInt32));
            columnInstanceNumber.AllowDBNull = false;
            Columns.Add(columnInstanceNumber);

            columnNetworkNumber = new DataColumn("NetworkNumber", typeof(UInt16));
            columnNetworkNumber.AllowDBNull = false;
            Columns.Add(columnNetworkNumber);

            columnScheduledDate = new DataColumn("ScheduledDate", typeof(DateTime));
            columnScheduledDate.AllowDBNull = false;
            Columns.Add(columnScheduledDate);

            // Auto-increment with the default seed and step gives 0, 1, 2… in insertion order;
            // ReadOnly stops callers from changing the key after the row exists.
            columnCommandID = new DataColumn("CommandID", typeof(Int64));
            columnCommandID.AutoIncrement = true;
            columnCommandID.ReadOnly = true;
            Columns.Add(columnCommandID);

            columnState = new DataColumn("State", typeof(CommandState));
            columnState.AllowDBNull = false;
            Columns.Add(columnState);

            columnStatusMessage = new DataColumn("StatusMessage", typeof(String));
            columnStatusMessage.AllowDBNull = true;
            Columns.Add(columnStatusMessage);

            // No AllowDBNull setting, so the column keeps the DataColumn default and accepts
            // nulls; new rows start at 0.
            columnStatusEnumValue = new DataColumn("StatusEnumValue", typeof(UInt16));
            columnStatusEnumValue.DefaultValue = 0;
            Columns.Add(columnStatusEnumValue);

            columnProgress = new DataColumn("Progress", typeof(UInt16));
            columnProgress.DefaultValue = 0;
            Columns.Add(columnProgress);

            // DateTime.MinValue marks "not set"; ProcessCompletedCommands fills EndTime with the
            // local time when a command finishes.
            columnStartTime = new DataColumn("StartTime", typeof(DateTime));
            columnStartTime.DefaultValue = DateTime.MinValue;
            Columns.Add(columnStartTime);

            columnEndTime = new DataColumn("EndTime", typeof(DateTime));
            columnEndTime.DefaultValue = DateTime.MinValue;
            Columns.Add(columnEndTime);

            // Empty string default so rows without a product code still satisfy the non-null rule
            // and compare as '' in filters.
            columnProductCode = new DataColumn("ProductCode", typeof(String));
            columnProductCode.AllowDBNull = false;
            columnProductCode.DefaultValue = String.Empty;
            Columns.Add(columnProductCode);

            columnOperationPhase = new DataColumn("OperationPhase", typeof(OperationPhase));
            columnOperationPhase.DefaultValue = OperationPhase.NotStarted;
            Columns.Add(columnOperationPhase);

            columnFECFileName = new DataColumn("FECFileName", typeof(String));
            columnFECFileName.AllowDBNull = false;
            columnFECFileName.DefaultValue = String.Empty;
            Columns.Add(columnFECFileName);

            // Defaults to 0; nothing in this class reads it apart from the column accessor.
            columnDownloadType = new DataColumn("DownloadType", typeof(UInt16));
            columnDownloadType.DefaultValue = 0;
            Columns.Add(columnDownloadType);

            // Default 65535 is UInt16.MaxValue; rows given no PanId all share that value when
            // grouped or counted.
            columnPanId = new DataColumn("PanId", typeof(UInt16));
            columnPanId.DefaultValue = 65535;
            Columns.Add(columnPanId);

            // When set, DeleteCommands may remove the row once its State is Completed, Aborted,
            // Failed or Deleted.
            columnRowToBeDeleted = new DataColumn("RowToBeDeleted", typeof(Boolean));
            // Flag only; the row remains visible to every CurrentRows query until DeleteCommands
            // removes it.
            columnRowToBeDeleted.AllowDBNull = false;
            columnRowToBeDeleted.DefaultValue = false;
            Columns.Add(columnRowToBeDeleted);

            // Empty default is the "not yet computed" marker that SetRadioCodePrefixString tests
            // before calling CommandHandler.
            columnRadioCodePrefix = new DataColumn("RadioCodePrefix", typeof(String));
            columnRadioCodePrefix.AllowDBNull = false;
            columnRadioCodePrefix.DefaultValue = string.Empty;
            Columns.Add(columnRadioCodePrefix);

            // Non-null with a freshly constructed GarvevexBACoid as default, so a new row never
            // holds DBNull here.
            columnCurrentBackgroundFile = new DataColumn("CurrentBackgroundFile", typeof(GarvevexBACoid));
            columnCurrentBackgroundFile.AllowDBNull = false;
            columnCurrentBackgroundFile.DefaultValue = new GarvevexBACoid();
            Columns.Add(columnCurrentBackgroundFile);            

            // create a unique constraint so that no two rows can have the same scheduled 
            // date, device & operation (possible only through multiple controller agent instances)
            UniqueConstraint uniqueConstraint = new UniqueConstraint(new DataColumn[] { columnScheduledDate, columnDeviceGuid, columnOperation });
            // Rows.Add checks this constraint; a second command with the same ScheduledDate,
            // DeviceGuid and Operation raises ConstraintException, which Add turns into an
            // AgentException.
            Constraints.Add(uniqueConstraint);

            // indentity column should be primary key
            PrimaryKey = new DataColumn[] { columnCommandID };

            // Invariant locale makes string comparison and sorting in Select filters and sort
            // expressions independent of the machine's culture.
            Locale = CultureInfo.InvariantCulture;
        }

        // Public methods

        internal void Add(UserCommand usrCmd)
        {
            try
            {
                // The row is created detached and initialized before it is added, so constraint
                // and null checks run once, on the complete row.
                Command command = NewCommand();
                command.Initialize(usrCmd);

                // Adding under the table lock keeps the insert and its CommandID assignment from
                // interleaving with deletes that also lock this.
                lock (this)
                {
                    Rows.Add(command);
                }
                // Both branches use the same Trace0029 format with six arguments; BACoid
                // addressing logs "i" and the instance number where the other form logs MAC and
                // router MAC.
                if (command.AppParams.UseBACoidAddressing)
                {
                    AgentLog.WriteInfo("CommandTable", "Add",
                        String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0029"), usrCmd.Operation.ToString("G"),
                        usrCmd.ScheduledDate.ToString(CultureInfo.InvariantCulture),
                        usrCmd.ProductCode, usrCmd.TargetNetworkNumber, "i", usrCmd.InstanceNumber));
                }
                else
                {
                    AgentLog.WriteInfo("CommandTable", "Add",
                        String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0029"), usrCmd.Operation.ToString("G"),
                        usrCmd.ScheduledDate.ToString(CultureInfo.InvariantCulture),
                        usrCmd.ProductCode, usrCmd.TargetNetworkNumber, usrCmd.MacAddress, usrCmd.RouterMacAddress));

                }
            }
            catch (ConstraintException)
            {
                // A duplicate of the (ScheduledDate, DeviceGuid, Operation) combination ends here;
                // the message carries operation, MAC and date so the caller can identify the
                // rejected command.
                throw new AgentException(String.Format(CultureInfo.CurrentUICulture,
                    AgentString.Get("Err0123"), usrCmd.Operation, usrCmd.MacAddress, usrCmd.ScheduledDate));
            }
            catch (Exception)
            {
                // Something bad happened, don't proceed.
                throw new AgentException(String.Format(CultureInfo.CurrentUICulture,
                    AgentString.Get("Err0123"), usrCmd.Operation, usrCmd.MacAddress, usrCmd.ScheduledDate));
            }
        }

        /// <summary>
        /// Removes only rows that are both finished (Completed, Aborted, Failed or Deleted) and flagged
        /// RowToBeDeleted. A finished row without the flag stays in the table.
        /// </summary>
        internal void DeleteCommands()
        {
            // Errors are collected here and rethrown after the try, so the caller always sees an
            // AgentException with MCSGeneralFailure rather than the raw exception.
            Status status = Status.NoError;
            string errorDetail = string.Empty;

            try
            {
                //Find the commands that are completed, failed, aborted or deleted
                string selectStat = String.Format(CultureInfo.CurrentUICulture, "{0}={1} OR {2}={3} OR {4}={5} OR {6}={7}",
                        columnState.ColumnName, (int)CommandState.Completed,
                        columnState.ColumnName, (int)CommandState.Aborted,
                        columnState.ColumnName, (int)CommandState.Failed,
                        columnState.ColumnName, (int)CommandState.Deleted);

                // Select returns a snapshot array, so deleting rows inside the loop does not
                // disturb the enumeration.
                Command[] cmArray = (Command[])Select(selectStat, null, System.Data.DataViewRowState.CurrentRows);
                //Delete those commands
                foreach (Command cmd in cmArray)
                {
                    // A finished row without the flag is skipped and stays queryable, e.g. for
                    // status reporting.
                    if (cmd.RowToBeDeleted == true)
                    {
                        AgentLog.WriteTrace("CommandTable", "DeleteCommands",
                            String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0030"), cmd.DeviceGuid));

                        lock (this)
                        {
                            // Delete followed by AcceptChanges detaches the row at once.
                            // AcceptChanges also commits every other pending change in the table,
                            // so GetAffectedCommands with Added or Modified no longer sees rows
                            // changed before this call.
                            cmd.Delete();
                            AcceptChanges();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                status = Status.MCSGeneralFailure;
                errorDetail = e.Message;
                AgentLog.WriteError("CommandTable", "DeleteCommands", AgentString.Get("Err0110") + e.ToString());
            }

            if (status != Status.NoError)
            {
                throw new AgentException(status, errorDetail);
            }
        }

        /// <summary>
        /// Only CommandAction.Delete is acted on; any other value throws inside the try, is logged
        /// with Err0110 and rethrown as an AgentException with MCSGeneralFailure.
        /// </summary>
        internal void ChangeState(CommandAction newState)
        {
            Status status = Status.NoError;
            string errorDetail = string.Empty;

            try
            {
                if (newState == CommandAction.Delete)
                {
                    DeleteWaitingCommands();
                }
                else
                {
                    throw new AgentException("This operation is currently not supported.");
                }
            }
            catch (Exception e)
            {
                status = Status.MCSGeneralFailure;
                errorDetail = e.Message;
                AgentLog.WriteError("CommandTable", "ChangeState", AgentString.Get("Err0110") + e.ToString());
            }

            if (status != Status.NoError)
            {
                throw new AgentException(status, errorDetail);
            }
        }

        /// <summary>
        /// Marks waiting commands Deleted and flags them. The rows stay in the table until
        /// DeleteCommands removes them.
        /// </summary>
        private void DeleteWaitingCommands()
        {
            //Find the commands that are still waiting
            string selectStmt = String.Format(CultureInfo.CurrentUICulture, "{0}={1}",
                        columnState.ColumnName, (int)CommandState.Waiting);

            // Only rows currently in the Waiting state are touched; running commands keep their
            // state.
            Command[] waitingCommands = (Command[])Select(selectStmt, null, DataViewRowState.CurrentRows);
            foreach (Command cmd in waitingCommands)
            {
                AgentLog.WriteInfo("CommandTable", "DeleteWaitingCommands",
                    String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0031"), cmd.MacAddress));

                lock (this)
                {
                    // State Deleted plus the flag is exactly what DeleteCommands needs to remove
                    // the row on its next pass.
                    cmd.State = CommandState.Deleted;
                    cmd.StatusMessage = "Command Deleted";
                    cmd.RowToBeDeleted = true;
                }
            }
        }

        /// <summary>
        /// Stamps each command's EndTime, logs it in the BACoid or MAC form, and removes its MAC
        /// from the download-group list so later multicast groups can start.
        /// </summary>
        internal void ProcessCompletedCommands(Command[] completedCommands)
        {
            //Process the successfully completed comands
            foreach (Command cmd in completedCommands)
            {
                //Set the end time and process the command
                cmd.EndTime = DateTime.Now;

                string logMessage;
                if (cmd.AppParams.UseBACoidAddressing)
                {
                    logMessage = String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0088"),
                                    cmd.Operation.ToString("G"), cmd.ProductCode, cmd.InstanceNumber,
                                    cmd.State.ToString("G"), cmd.EndTime);
                }
                else
                {
                    logMessage = String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0032"),
                                   cmd.Operation.ToString("G"), cmd.ProductCode, cmd.MacAddress,
                                   cmd.State.ToString("G"), cmd.EndTime);
                }

                AgentLog.WriteTrace("CommandTable", "ProcessCompletedCommands", logMessage);
                //If first unique download group cmd completes, remove cmd from list and activate others
                bool complete;
                lock (uniqueDownloadGroupMacListLock)
                {
                    // List.Remove returns true only when the MAC was present and removes a single
                    // occurrence. Example: list {5, 7}; completing MAC 5 leaves one entry,
                    // completing 7 empties it and lifts the block in GetMulticastCommands.
                    complete = uniqueDownloadGroupMacAddrs.Remove(cmd.MacAddress);
                }
                if (complete)
                {
                    AgentLog.WriteTrace("CommandTable", "ProcessCompletedCommands", "Removed " + cmd.MacAddress.ToString(CultureInfo.CurrentUICulture) + " from uniqueDownloadGroupMacAddrs; remaining count = " + uniqueDownloadGroupMacAddrs.Count.ToString(CultureInfo.CurrentUICulture));
                }
            }
        }

        /// <summary>
        /// Returns rows in the given DataViewRowState, e.g. Added or Modified since the last
        /// AcceptChanges, which DeleteCommands issues after each removal.
        /// </summary>
        internal Command[] GetAffectedCommands(DataViewRowState state)
        {
            return (Command[])Select(null, null, state);
        }

        /// <summary>
        /// Collects the commands that can share one transfer with the given command, or returns
        /// null while an earlier download group is still running.
        /// </summary>
        internal Command[] GetMulticastCommands(Command command)
        {
            bool haveOtherProdCodeSameOpType = false;
            // A non-empty download-group list means a seeded or simultaneous group is still
            // running; activation of anything else is deferred.
            if (uniqueDownloadGroupMacAddrs.Count > 0)
            {
                AgentLog.WriteTrace("CommandTable", "GetMulticastCommands", "Delaying activation of MAC addr " + command.MacAddress.ToString(CultureInfo.CurrentUICulture) + " until 1st unique download group completes.");
                return null;
            }

            //First select the commands that are in the same state
            //and which have the same product code, Router MAC and operation.
            string selectStmt = String.Format("{0}={1} AND {2}='{3}' AND {4}={5} AND {6}={7}",
                            columnState.ColumnName, (int)command.State,
                            columnProductCode.ColumnName, command.ProductCode,
                            columnRouterMacAddress.ColumnName, command.RouterMacAddress,
                            columnOperation.ColumnName, (int)command.Operation);
            //Order by scheduled date. For devices requesting same scheduled date,
            //we need to refer to the product code.
            string strOrderBy = string.Format("{0} ASC, {1} ASC",
                                                    columnScheduledDate.ColumnName,
                                                    columnProductCode.ColumnName);

            // When the given command is a current row, it satisfies its own filter, so the result
            // contains at least that row; ordering puts the earliest scheduled first.
            Command[] cmdArray = (Command[])Select(selectStmt, strOrderBy, DataViewRowState.CurrentRows);

            if (command.Operation == OperationType.TransferMainAndRadioCodeToDevice
                || command.Operation == OperationType.TransferRadioCodeToDevice)
            {
                // These transfers go to one device at a time: only the earliest matching row is
                // returned.
                return new Command[] { cmdArray[0] };
            }
            else if (command.Operation == OperationType.SeededMainAndRadioTransferToDevice
                     || command.Operation == OperationType.SimultaneousMainAndRadioTransferToDevice)
            {
                // Seeded or simultaneous transfers group rows by radio code prefix, starting from
                // the earliest row.
                List<Command> commandList = new List<Command>();

                commandList.Add(cmdArray[0]);
                // May write the computed prefix back into the row.
                string radioCodePrefix = SetRadioCodePrefixString(cmdArray[0]);
                StringBuilder matchingList = new StringBuilder();
                matchingList.Append("Matching radio file download device list: ");
                matchingList.Append(cmdArray[0].MacAddress.ToString(CultureInfo.CurrentUICulture)).Append(" ");

                // If the first row has no prefix, no other row is added to the group; any other
                // candidate only marks the batch as mixed.
                if (!string.IsNullOrEmpty(radioCodePrefix))
                {
                    for (int index = 1; index < cmdArray.Length; index++)
                    {
                        string tempPrefix = SetRadioCodePrefixString(cmdArray[index]);
                        if (!string.IsNullOrEmpty(tempPrefix) && tempPrefix.Equals(radioCodePrefix))
                        {
                            commandList.Add(cmdArray[index]);
                            matchingList.Append(cmdArray[index].MacAddress.ToString(CultureInfo.CurrentUICulture)).Append(" ");
                        }
                        else
                        {
                            // A row with an empty or different prefix stays out of this group and
                            // forces the group-first rule below.
                            haveOtherProdCodeSameOpType = true;
                        }
                    }
                }
                else if (cmdArray.Length > 1)
                {
                    haveOtherProdCodeSameOpType = true;
                }

                if (!haveOtherProdCodeSameOpType)
                {
                    // Even a group whose rows all match must run first when waiting rows with a
                    // different product code share the same state, router and operation.
                    haveOtherProdCodeSameOpType = HaveOtherProductCodesWithSameOperationType(cmdArray[0]);
                }

                lock (uniqueDownloadGroupMacListLock)
                {
                    // The old list is cleared on every pass through this branch, so only the
                    // latest group is tracked.
                    uniqueDownloadGroupMacAddrs.Clear();
                }

                if (haveOtherProdCodeSameOpType)
                {
                    lock (uniqueDownloadGroupMacListLock)
                    {
                        for (int i = 0; i < commandList.Count; i++)
                        {
                            // Example: waiting rows A and B with prefix X and C with prefix Y give
                            // group {A, B}; their MACs are stored, and C waits until both
                            // complete.
                            uniqueDownloadGroupMacAddrs.Add(commandList[i].MacAddress);
                        }
                    }

                    AgentLog.WriteTrace("CommandTable", "GetMulticastCommands",
                    "Due to multiple product code and radio flag types, the first group of controllers in the matching list will be completed before other commands are activated.");
                }

                AgentLog.WriteTrace("CommandTable", "GetMulticastCommands", matchingList.ToString());
                // From here on cmdArray holds only the chosen group.
                cmdArray = commandList.ToArray();
            }

            // On the sensor-actuator bus the router's own row is filtered out; otherwise the rows
            // are filtered by PanId.
            if (BusType.SensorActuatorBus == ConnectionAgent.Instance.BusType)
            {
                //Remove the router from the downloaded command array if the operation type is anything other 
                //than application upload. For upload operation, the router will be included in the command 
                //array always and will be the first command in the command array.
                List<Command> returnCmdList = new List<Command>();
                // Compared with each row's MacAddress to find the router's own command.
                ushort routerMacAddress = ConnectionAgent.Instance.RouterMacAddress;
                foreach (Command cmd in cmdArray)
                {
                    if (cmd.MacAddress == routerMacAddress)
                    {
                        // An upload from the router is kept in the list; any other operation aimed
                        // at the router is not.
                        if (command.Operation == OperationType.TransferApplicationToComputer)
                        {
                            returnCmdList.Add(cmd);
                        }
                        else
                        {
                            // If its the only command, just return it and let the FCI report the error.
                            if (cmdArray.GetLength(0) == 1)
                            {
                                // A lone router command is returned unchanged so the failure is
                                // reported further down the line instead of here.
                                return new Command[] { cmd };
                            }

                            // With other devices in the batch, the router row is failed, completed
                            // and flagged, so DeleteCommands removes it and it is not offered
                            // again.
                            cmd.State = CommandState.Failed;
                            cmd.StatusMessage = String.Format(CultureInfo.CurrentUICulture,
                                AgentString.Get("Err0150"), cmd.MacAddress);
                            cmd.OperPhase = OperationPhase.OperationComplete;
                            cmd.RowToBeDeleted = true;
                        }
                    }
                    else
                    {
                        returnCmdList.Add(cmd);
                    }
                }
                return returnCmdList.ToArray();
            }
            else // EIA-852.
            {
                // For Eia852 use pan ids for grouping, not product codes.
                List<Command> eiaDownloads = new List<Command>();
                foreach (Command cmd in cmdArray)
                {
                    // EIA-852 groups by PanId; rows in the group with another PanId are left out
                    // and stay waiting.
                    if (cmd.PanId == command.PanId)
                    {
                        eiaDownloads.Add(cmd);
                    }
                }
                return eiaDownloads.ToArray();
            } // End of EIA-852.

        }

        /// <summary>
        /// True when any row with the same state, router and operation has a different product
        /// code.
        /// </summary>
        private bool HaveOtherProductCodesWithSameOperationType(Command command)
        {
            string selectStmt = String.Format("{0}={1} AND {2}<>'{3}' AND {4}={5} AND {6}={7}",
                                            columnState.ColumnName, (int)command.State,
                                            columnProductCode.ColumnName, command.ProductCode,
                                            columnRouterMacAddress.ColumnName, command.RouterMacAddress,
                                            columnOperation.ColumnName, (int)command.Operation);
            // The single-argument Select uses no sort, so only the count matters.
            Command[] cmdArray = (Command[])Select(selectStmt);

            return cmdArray.Length != 0;
        }

        // For interleaved radio downloads (including seeded rf download) include all
        // controllers with the correct router that have the right operation, regardless of 
        // the other settings. 
        internal Command[] GetInterleavedCommands(Command command)
        {
            // Unlike GetMulticastCommands there is no product-code or prefix filter and no
            // download-group gate: every row with the same state, router and operation is
            // included.
            string selectStmt = String.Format("{0}={1} AND {2}={3} AND {4}={5}",
                                            columnState.ColumnName, (int)command.State,
                                            columnRouterMacAddress.ColumnName, command.RouterMacAddress,
                                            columnOperation.ColumnName, (int)command.Operation);
            string strOrderBy = string.Format("{0} ASC, {1} ASC",
                                                    columnScheduledDate.ColumnName,
                                                    columnProductCode.ColumnName);

            Command[] cmdArray = (Command[])Select(selectStmt, strOrderBy, DataViewRowState.CurrentRows);

            //Remove the router from the downloaded command array if the operation type is anything other 
            //than application upload. For upload operation, the router will be included in the command 
            //array always and will be the first command in the command array.
            if (BusType.SensorActuatorBus == ConnectionAgent.Instance.BusType)
            {
                List<Command> returnCmdList = new List<Command>();
                // The router MAC is widened to uint here; the comparison with each row's
                // MacAddress works the same as in GetMulticastCommands.
                uint routerMacAddress = ConnectionAgent.Instance.RouterMacAddress;
                foreach (Command cmd in cmdArray)
                {
                    if (cmd.MacAddress == routerMacAddress)
                    {
                        if (command.Operation == OperationType.TransferApplicationToComputer)
                        {
                            returnCmdList.Add(cmd);
                        }
                        else
                        {
                            // If its the only command, just return it and let the FCI report the error.
                            if (cmdArray.GetLength(0) == 1)
                            {
                                return new Command[] { cmd };
                            }

                            // Same handling as in GetMulticastCommands: the router row is failed
                            // and flagged so it is removed on the next DeleteCommands.
                            cmd.State = CommandState.Failed;
                            cmd.StatusMessage = String.Format(CultureInfo.CurrentUICulture,
                                AgentString.Get("Err0150"), cmd.MacAddress);
                            cmd.OperPhase = OperationPhase.OperationComplete;
                            cmd.RowToBeDeleted = true;
                        }
                    }

                    else
                    {
                        returnCmdList.Add(cmd);
                    }
                }
                return returnCmdList.ToArray();
            }
            else // EIA-852.
            {
                // EIA-852 returns the whole ordered set with no PanId filtering.
                return cmdArray;
            }
        }

        /// <summary>
        /// Replaces the caller's list with a new one holding the candidates whose device, and whose
        /// router when there is one, has no command in progress; candidates that are rejected are
        /// simply left out.
        /// </summary>
        internal void GetCommandsToActivate(Command[] commands, ref List<Command> commandList)
        {
            // For each of the controllers involved, check to see if any other command is in
            // the middle of an activity for that controller, i.e. a command that is not
            // waiting, completed, failed or aborted.
            // If there aren't any running or pending commands for that device, any and all commands
            // in the candidate set may be executed. 
            commandList = new List<Command>();

            // Null input still gives the caller an empty list, never null.
            if (commands == null)
            {
                // There are no commands to activate.
                return;
            }

            int commandCount = commands.Length;
            for (int i = 0; i < commandCount; ++i)
            {
                //First find out if there is already an operation going on for this device.
                string searchStmt = String.Format("({0}<>{1} AND {2}<>{3} AND {4}<>{5} AND {6}<>{7}) AND {8}={9}",
                                                      columnState.ColumnName, (int)CommandState.Waiting,
                                                      columnState.ColumnName, (int)CommandState.Completed,
                                                      columnState.ColumnName, (int)CommandState.Failed,
                                                      columnState.ColumnName, (int)CommandState.Aborted,
                                                      columnMacAddress.ColumnName, commands[i].MacAddress);

                // A row counts as in progress unless it is Waiting, Completed, Failed or Aborted,
                // so Activated, Pending or Deleted rows for the same MAC block the candidate. A
                // waiting candidate never blocks itself.
                Command[] activeCommands =
                    (Command[])Select(searchStmt, null, DataViewRowState.CurrentRows);

                if (activeCommands.Length == 0)
                {
                    // No other operation is running or pending for this device. 

                    // We need to verify that the router is not being used for other currently active commands.
                    if (commands[i].RouterMacAddress != 0xFF)
                    {
                        // This indicates it's not a router being downloaded.
                        // Mac address will be 0xFF...
                        searchStmt = String.Format("({0}<>{1} AND {2}<>{3} AND {4}<>{5} AND {6}<>{7}) AND {8}={9}",
                                                          columnState.ColumnName, (int)CommandState.Waiting,
                                                          columnState.ColumnName, (int)CommandState.Completed,
                                                          columnState.ColumnName, (int)CommandState.Failed,
                                                          columnState.ColumnName, (int)CommandState.Aborted,
                                                          columnMacAddress.ColumnName, commands[i].RouterMacAddress);

                        // This second query looks up the router's MAC in the MacAddress column,
                        // not the RouterMacAddress column.
                        activeCommands =
                            (Command[])Select(searchStmt, null, DataViewRowState.CurrentRows);

                        if (activeCommands.Length == 0)
                        {
                            commandList.Add(commands[i]);
                            AgentLog.WriteTrace("CommandTable", "GetCommandsToActivate",
                                            String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0033"),
                                            commands[i].MacAddress));
                        }
                    }
                    else
                    {
                        // We may be downloading a router; if so, add it.
                        commandList.Add(commands[i]);
                        // Router-value candidates are accepted once their own MAC is free; they
                        // are logged at info level, while other candidates are logged as trace.
                        AgentLog.WriteInfo("CommandTable", "GetCommandsToActivate",
                                            String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0033"),
                                            commands[i].MacAddress));
                    }
                }
            }
        }

        /// <summary>
        /// Counts rows with this PanId that have left the Waiting state and are not flagged for
        /// deletion; finished but unflagged rows are still counted.
        /// </summary>
        internal int GetPanIdActiveCount(ushort panId)
        {
            string searchStmt = String.Format("{0}<>{1} AND {2}={3} AND {4}={5}",
                                              columnState.ColumnName, (int)CommandState.Waiting,
                                              columnPanId.ColumnName, panId,
                                              columnRowToBeDeleted.ColumnName, false);

            Command[] activeCommands = (Command[])Select(searchStmt, null, DataViewRowState.CurrentRows);
            return activeCommands.Length;
        }

        internal Command GetFirstCommandToActivate()
        {
            Command command = null;
            string searchStmt;
            searchStmt = String.Format("{0}={1}", columnState.ColumnName, (int)CommandState.Waiting);

            // We need to sort by Date and finally by Product Code.
            string strOrderBy = string.Format("{0} ASC, {1} ASC, {2} ASC",
                                                    columnScheduledDate.ColumnName,
                                                    columnOperationSort.ColumnName,
                                                    columnProductCode.ColumnName);
            // Sorted by scheduled date, then OperationSort, then product code, so the earliest
            // waiting command comes first.
            Command[] commands = (Command[])Select(searchStmt, strOrderBy, DataViewRowState.CurrentRows);

            if (commands.Length == 0)
            {
                // Returns null when nothing is waiting.
                return command;
            }

            // We don't want to activate any commands that are in the same activity
            // as anything marked to be activated or in the middle of being activated.
            searchStmt = String.Format("{0}={1} OR {2}={3}",
                                columnOperationPhase.ColumnName, (int)OperationPhase.Activate,
                                columnOperationPhase.ColumnName, (int)OperationPhase.DuringActivate);

            // Any row in the Activate or DuringActivate phase blocks new activations for the same
            // DeviceGuid.
            Command[] activatingCommands = (Command[])Select(searchStmt, null, DataViewRowState.CurrentRows);
            if (activatingCommands.Length > 0)
            {
                // Now we need to locate a command that is not stopped by an equivalent command.
                foreach (Command candidate in commands)
                {
                    bool activatingDevice = false;
                    foreach (Command activating in activatingCommands)
                    {
                        if (candidate.DeviceGuid == activating.DeviceGuid)
                        {
                            activatingDevice = true;
                            break;
                        }
                    }
                    if (!activatingDevice)
                    {
                        command = candidate;
                        break;
                    }
                }
            }
            else
            {
                // Nothing is activating, so the earliest waiting command is returned.
                command = commands[0];
            }
            return command;
        }

        /// <summary>
        /// Reports whether a row is in the Media or DuringMedia phase, looking at the operation of
        /// the first such row only.
        /// </summary>
        internal bool LoadActivityInProgress()
        {
            string searchStmt = String.Format("{0}={1} OR {2}={3}",
                                  columnOperationPhase.ColumnName, (int)OperationPhase.Media,
                                  columnOperationPhase.ColumnName, (int)OperationPhase.DuringMedia);

            Command[] candidates = (Command[])Select(searchStmt, null, DataViewRowState.CurrentRows);
            if (candidates.Length > 0)
            {
                // If the first row found is a seeded or simultaneous transfer, the result is false
                // even when other rows in those phases have other operations.
                if (candidates[0].Operation == OperationType.SimultaneousMainAndRadioTransferToDevice
                    || candidates[0].Operation == OperationType.SeededMainAndRadioTransferToDevice)
                {
                    // The seeded download never has a phase of Download status because of radio flags
                    return false;
                }
                return true;
            }

            return false;
        }

        /// <summary>
        /// Exact-match grouping: same state, same scheduled date to the tick, same product code and
        /// same operation, regardless of router.
        /// </summary>
        internal Command[] GetCommandsForMulticast(Command command)
        {
            //First select the commands that are in the same state
            //and which are scheduled on the same date and which perform
            //the same operation - download, verify, schedule, restart, or manufacture info.
            string selectStmt = String.Format(CultureInfo.InvariantCulture, "{0}={1} AND {2}='{3}' AND {4}='{5}' AND {6}={7}",
                            columnState.ColumnName, (int)command.State,
                            columnScheduledDate.ColumnName, command.ScheduledDate.ToString("yyyy-MM-ddTHH:mm:ss.fffffff", CultureInfo.InvariantCulture),
                            columnProductCode.ColumnName, command.ProductCode,
                            columnOperation.ColumnName, (int)command.Operation);

            return (Command[])Select(selectStmt, null, DataViewRowState.CurrentRows);
        }

        /// <summary>
        /// Only Activated and Pending count here; Executing and Commanded rows, which
        /// GetFirstCommandToAbort does count, are not returned.
        /// </summary>
        internal Command[] GetRunningCommands()
        {
            string selectStmt = String.Format("{0}={1} OR {0}={2}",
                   columnState.ColumnName, (int)CommandState.Activated, (int)CommandState.Pending);

            return (Command[])Select(selectStmt, null, DataViewRowState.CurrentRows);
        }

        /// <summary>
        /// Despite the method name, it matches rows whose operation is
        /// TransferApplicationToComputer for this MAC and router, then fails and flags all of them.
        /// </summary>
        internal void SetApplicationDownloadToFailed(UInt16 macAddress, UInt16 routerMacAddress, String logMessage)
        {
            string selectStmt = String.Format("{0}={1} AND {2}={3} AND {4}={5}",
                                              columnMacAddress.ColumnName, (int)macAddress,
                                              columnRouterMacAddress.ColumnName, (int)routerMacAddress,
                                              columnOperation.ColumnName, (int)OperationType.TransferApplicationToComputer);

            Command[] cmdArray = (Command[])Select(selectStmt, null, DataViewRowState.CurrentRows);

            if (cmdArray.GetLength(0) > 0)
            {
                // Updates lock the CommandTable type object, not the instance lock used by Add and
                // DeleteCommands.
                lock (typeof(CommandTable))
                {
                    AgentLog.WriteTrace("CommandTable", "SetApplicationDownloadToFailed",
                        String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0081"),
                            macAddress.ToString(), routerMacAddress.ToString()));

                    foreach (Command cmd in cmdArray)
                    {
                        cmd.State = CommandState.Failed;
                        cmd.StatusMessage = logMessage;
                        cmd.OperPhase = OperationPhase.OperationComplete;
                        cmd.RowToBeDeleted = true;
                    }
                }
            }
        }

        /// <summary>
        /// Overwrites state, message, phase and the deletion flag on every current row and writes a
        /// history line for each row.
        /// </summary>
        internal void UpdateAll(CommandState state, String statusText, OperationPhase phase, Boolean rowDeleted)
        {
            // If the table is empty nothing is logged or written.
            Command[] commands = GetAllCommands();

            if (commands.Length > 0)
            {
                lock (typeof(CommandTable))
                {
                    AgentLog.WriteTrace("CommandTable", "UpdateAll",
                        String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0071"), state, statusText));

                    foreach (Command cmd in commands)
                    {
                        cmd.State = state;
                        cmd.StatusMessage = statusText;
                        cmd.OperPhase = phase;
                        // Setting the flag on rows whose state is not finished does not remove
                        // them: DeleteCommands also requires Completed, Aborted, Failed or
                        // Deleted.
                        cmd.RowToBeDeleted = rowDeleted;
                        AgentLog.WriteHistory(cmd.CreateHistoryString());
                    }
                }
            }
        }

        internal Command[] GetAllCommands()
        {
            return (Command[])Select(null, null, DataViewRowState.CurrentRows);
        }

        /// <summary>
        /// Flags every row that matches MAC, router, instance and operation, regardless of
        /// scheduled date; the state is left unchanged, so DeleteCommands removes a row only once
        /// it is also finished.
        /// </summary>
        internal void SetCommandDeleted(Command command)
        {
            string selectStmt = String.Format("{0}={1} AND {2}={3} AND {4}={5} AND {6}={7}",
                columnMacAddress.ColumnName, (int)command.MacAddress,
                columnRouterMacAddress.ColumnName, (int)command.RouterMacAddress,
                columnInstanceNumber.ColumnName, (int)command.InstanceNumber,
                columnOperation.ColumnName, (int)command.Operation);

            Command[] cmdArray = (Command[])Select(selectStmt, null, DataViewRowState.CurrentRows);
            lock (typeof(CommandTable))
            {
                foreach (Command cmd in cmdArray)
                {
                    cmd.RowToBeDeleted = true;
                    AgentLog.WriteTrace("CommandTable", "SetCommandDeleted",
                            String.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0034"), cmd.DeviceGuid));
                }
            }
        }

        /// <summary>
        /// Returns one command that is Activated, Executing, Commanded or Pending, or null when
        /// none is. No sort expression is given, so which matching row comes first is left to
        /// Select's default order.
        /// </summary>
        internal Command GetFirstCommandToAbort()
        {

            // First select the commands that are still active
            string selectStmt = String.Format("{0}={1} OR {0}={2} OR {0}={3} OR {0}={4}",
               columnState.ColumnName, (int)CommandState.Activated, (int)CommandState.Executing,
               (int)CommandState.Commanded, (int)CommandState.Pending);

            Command[] cmdArray = (Command[])Select(selectStmt, null, DataViewRowState.CurrentRows);

            if (cmdArray.Length == 0)
            {
                // No commands to abort
                return null;
            }

            // Send abort for the first controller
            return cmdArray[0];
        }

        // Private methods

        private Command NewCommand()
        {
            return (Command)NewRow();
        }

        /// <summary>
        /// Despite the name, returns the row's radio code prefix: the cached value when present,
        /// otherwise the value computed by CommandHandler from product code and MAC, which is also
        /// stored in the row.
        /// </summary>
        static string SetRadioCodePrefixString(Command deviceCommand)
        {
            string prefix = string.IsNullOrEmpty(deviceCommand.RadioCodePrefix)
                ? CommandHandler.DetermineRadioCodePrefix(deviceCommand.ProductCode, deviceCommand.MacAddress)
                : deviceCommand.RadioCodePrefix;

            if (string.IsNullOrEmpty(deviceCommand.RadioCodePrefix))
            {
                // Writing the cached value modifies the row, so it shows up as Modified to
                // GetAffectedCommands until the next AcceptChanges.
                deviceCommand.RadioCodePrefix = prefix;
            }

            return prefix;
        }

        /// <summary>
        /// Called by NewRow; this is what makes every row in the table a Command.
        /// </summary>
        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new Command(builder);
        }

        /// <summary>
        /// Lets Select and the row arrays be typed as Command, which the array casts in this class
        /// rely on.
        /// </summary>
        protected override Type GetRowType()
        {
            return typeof(Command);
        }

        // Properties

        internal DataColumn OperationColumn
        {
            // These accessors expose the column objects themselves, not row values, for callers
            // that build filters or read cells by column.
            get
            {
                return columnOperation;
            }
        }

        internal DataColumn OperationSortColumn
        {
            get
            {
                return columnOperationSort;
            }
        }


        internal DataColumn RouterMacAddressColumn
        {
            get
            {
                return columnRouterMacAddress;
            }
        }

        internal DataColumn CommandIdColumn
        {
            get
            {
                return columnCommandID;
            }
        }

        internal DataColumn StateColumn
        {
            get
            {
                return columnState;
            }
        }

        internal DataColumn StatusMessageColumn
        {
            get
            {
                return columnStatusMessage;
            }
        }

        internal DataColumn StatusEnumValueColumn
        {
            get
            {
                return columnStatusEnumValue;
            }
        }

        internal DataColumn ProgressColumn
        {
            get
            {
                return columnProgress;
            }
        }

        internal DataColumn StartTimeColumn
        {
            get
            {
                return columnStartTime;
            }
        }

        internal DataColumn EndTimeColumn
        {
            get
            {
                return columnEndTime;
            }
        }

        internal DataColumn ScheduledDateColumn
        {
            get
            {
                return columnScheduledDate;
            }
        }

        internal DataColumn ProductCodeColumn
        {
            get
            {
                return columnProductCode;
            }
        }

        /// <summary>
        /// Returns the CurrentBackgroundFile column, not a file value.
        /// </summary>
        internal DataColumn CurrentBackgroundFile
        {
            get
            {
                return columnCurrentBackgroundFile;
            }
        }

        internal DataColumn ApplicationParamsColumn
        {
            get
            {
                return columnApplicationParams;
            }
        }

        internal DataColumn DeviceGuidColumn
        {
            get
            {
                return columnDeviceGuid;
            }
        }

        internal DataColumn MacAddressColumn
        {
            get
            {
                return columnMacAddress;
            }
        }

        /// <summary>
        /// Returns the InstanceNumber column; the property keeps its own name.
        /// </summary>
        internal DataColumn columnInstanceNumberColumn
        {
            get
            {
                return columnInstanceNumber;
            }
        }

        internal DataColumn NetworkNumberColumn
        {
            get
            {
                return columnNetworkNumber;
            }
        }

        internal DataColumn OperationPhaseColumn
        {
            get
            {
                return columnOperationPhase;
            }
        }

        internal DataColumn FECFileNameColumn
        {
            get
            {
                return columnFECFileName;
            }
        }

        internal DataColumn PanIdColumn
        {
            get
            {
                return columnPanId;
            }
        }

        internal DataColumn DownloadTypeColumn
        {
            get
            {
                return columnDownloadType;
            }
        }

        internal DataColumn RowToBeDeletedColumn
        {
            get
            {
                return columnRowToBeDeleted;
            }
        }

        internal DataColumn RadioCodePrefixColumn
        {
            get
            {
                return columnRadioCodePrefix;
            }
        }
    }
}
