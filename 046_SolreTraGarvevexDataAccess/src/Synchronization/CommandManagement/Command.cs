/*
 * Wraps one row of a command table as a typed command: Initialize fills the row from a user
 * request and leaves it Waiting, each property reads or writes one column, and CreateHistoryString
 * turns the row into a single tab-separated history line. Every column object comes from the
 * CommandTable captured when the row is built. Every setter locks that table, so writes from rows
 * of the same table run one at a time, while getters read without a lock. StartTime has to be set
 * before CreateHistoryString is called, since the elapsed time is measured from it.
 */
using System;
using System.Data;
using System.Globalization;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;

namespace SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement
{
    /// <summary>
    /// Getters unbox column values straight to their property types, so a column that still holds
    /// DBNull or a value of another type makes the getter throw InvalidCastException.
    /// </summary>
    internal class Command : DataRow
    {
        /// <summary>
        /// Passed to AgentLog as the class name when CreateHistoryString logs a failure.
        /// </summary>
        private const string className = "Command";
        /// <summary>
        /// Owner table cached as a CommandTable, supplying the column objects that every accessor
        /// indexes by.
        /// </summary>
        private readonly CommandTable commandTable;

        #region constructor

        internal Command(DataRowBuilder rb)
            : base(rb)
        {
            // The cast throws InvalidCastException if the row is built for a table that is not a
            // CommandTable.
            commandTable = (CommandTable)Table;
        }

        /// <summary>
        /// Copies the routing, device and scheduling fields from the request, then resets status,
        /// so a freshly initialized row reads Waiting as both State and StatusMessage.
        /// usrCmd.AppParam must not be null, because its FileName is read for FECFileName.
        /// </summary>
        internal void Initialize(UserCommand usrCmd)
        {
            RouterMacAddress = usrCmd.RouterMacAddress;
            AppParams = usrCmd.AppParam;
            DeviceGuid = usrCmd.DeviceGuid;
            MacAddress = usrCmd.MacAddress;
            InstanceNumber = usrCmd.InstanceNumber;
            NetworkNumber = usrCmd.TargetNetworkNumber;
            
            Operation = usrCmd.Operation;
            // OperationSort starts as a copy of Operation, and the three main-and-radio transfer
            // kinds are then folded into TransferMainCodeToDevice in this column only. For
            // example, a SimultaneousMainAndRadioTransferToDevice request keeps that value in
            // Operation but carries TransferMainCodeToDevice here.
            OperationSort = usrCmd.Operation;
            if (OperationSort == OperationType.TransferMainAndRadioCodeToDevice ||
                OperationSort == OperationType.SimultaneousMainAndRadioTransferToDevice ||
                OperationSort == OperationType.SeededMainAndRadioTransferToDevice)
            {
                OperationSort = OperationType.TransferMainCodeToDevice;
            }

            ScheduledDate = usrCmd.ScheduledDate;
            ProductCode = usrCmd.ProductCode;
            State = CommandState.Waiting;
            FECFileName = usrCmd.AppParam.FileName;

            // Runs after State is assigned so the message matches it; the G format gives the enum
            // member name.
            StatusMessage = State.ToString("G");
            PanId = usrCmd.PanId;
        }

        /// <summary>
        /// Compares by CommandID alone, so two rows with the same ID count as equal even when other
        /// columns differ; obj must be a Command or the cast throws.
        /// </summary>
        internal bool isEqualTo(object obj)
        {
            Command rightCmd = (Command)obj;

            return CommandID == rightCmd.CommandID;
        }

        #endregion

        #region create history string

        /// <summary>
        /// Returns an empty string when any step throws, for example when StartTime is DBNull or
        /// lies in the future; the error is logged rather than rethrown.
        /// </summary>
        internal string CreateHistoryString()
        {
            string historyStr = string.Empty;
            try
            {
                // The tick difference becomes a DateTime counted from year 1, so its time of day
                // equals the elapsed span: a start at 10:00:00 and a call at 11:30:15 give
                // 01:30:15 under the T format. Whole days drop out, so 25 hours reads 01:00:00,
                // and a negative difference throws ArgumentOutOfRangeException, which the catch
                // below handles.
                Int64 ticksDiff = DateTime.Now.Ticks - StartTime.Ticks;
                DateTime elapseTimeActual = new DateTime(ticksDiff);
                string elapsed = elapseTimeActual.ToString("T",DateTimeFormatInfo.InvariantInfo);

                CultureInfo ci = CultureInfo.CurrentUICulture;
                string format = "{0:-20:G}\t{1:-20:G}\t{2:-20:G}\t{3:-20:G}\t{4:-20:G}\t{5:-20:G}\t{6:-20:G}\t{7:-20:G}\t{8:-20:G}\t{9:-20:G}\t{10:-20:G}";

                // Eleven tab-separated fields in this order: product code, network number, MAC,
                // instance, progress, operation, state, elapsed, status message, start time and
                // the current time. The two timestamps use the current culture through ToString(),
                // while elapsed was already formatted with the invariant culture.
                historyStr = string.Format(ci, format, ProductCode, NetworkNumber.ToString(), 
                                                        MacAddress.ToString(), InstanceNumber.ToString(),
                                                        Progress.ToString(), Operation.ToString(), State.ToString(),
                                                        elapsed, StatusMessage, StartTime.ToString(), DateTime.Now.ToString());

            }
            catch (Exception e)
            {
                
                AgentLog.WriteError(className, "CreateHistoryString", e.ToString());
            }
            
            return historyStr;
        }

        #endregion

        #region Accessors and Mutators

        internal Common.OperationType Operation
        {
            get
            {
                return (Common.OperationType)this[commandTable.OperationColumn];
            }
            set
            {
                // Locking the owning table serializes this write with every other setter on rows
                // of the same table, because DataTable writes need outside synchronization.
                lock (Table)
                {
                    this[commandTable.OperationColumn] = value;
                }
            }
        }

        /// <summary>
        /// Private; only Initialize writes it, deriving it from the requested Operation.
        /// </summary>
        private Common.OperationType OperationSort
        {
            get
            {
                return (Common.OperationType)this[commandTable.OperationSortColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.OperationSortColumn] = value;
                }
            }
        }


        internal ushort RouterMacAddress
        {
            get
            {
                return (ushort)this[commandTable.RouterMacAddressColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.RouterMacAddressColumn] = value;
                }
            }
        }

        internal string FECFileName
        {
            get
            {
                return (string)this[commandTable.FECFileNameColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.FECFileNameColumn] = value;
                }
            }
        }

        internal bool RowToBeDeleted
        {
            get
            {
                return ((bool)this[commandTable.RowToBeDeletedColumn]);
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.RowToBeDeletedColumn] = value;
                }
            }
        }

        internal string RadioCodePrefix
        {
            get
            {
                return (string)this[commandTable.RadioCodePrefixColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.RadioCodePrefixColumn] = value;
                }
            }
        }
        internal ApplicationParameters AppParams
        {
            get
            {
                return (ApplicationParameters)this[commandTable.ApplicationParamsColumn];
            }
            set
            {
                lock (Table)
                {
                    ApplicationParameters appParams = value;
                    this[commandTable.ApplicationParamsColumn] = appParams;
                }
            }
        }
        internal string DeviceGuid
        {
            get
            {
                return (string)this[commandTable.DeviceGuidColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.DeviceGuidColumn] = value;

                }
            }
        }
        internal ushort MacAddress
        {
            get
            {
                return (ushort)this[commandTable.MacAddressColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.MacAddressColumn] = value;
                }
            }
        }
        internal uint InstanceNumber
        {
            get
            {
                return (uint)this[commandTable.columnInstanceNumberColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.columnInstanceNumberColumn] = value;
                }
            }
        }
        internal ushort PanId
        {
            get
            {
                return (ushort)this[commandTable.PanIdColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.PanIdColumn] = value;
                }
            }
        }
        internal ushort DownloadType
        {
            get
            {
                return (ushort)this[commandTable.DownloadTypeColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.DownloadTypeColumn] = value;
                }
            }
        }
        internal ushort NetworkNumber
        {
            get
            {
                return (ushort)this[commandTable.NetworkNumberColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.NetworkNumberColumn] = value;
                }
            }
        }
        /// <summary>
        /// Has only a getter, so this class never writes the ID; isEqualTo depends on it.
        /// </summary>
        internal Int64 CommandID
        {
            get
            {
                return (Int64)this[commandTable.CommandIdColumn];
            }
        }
        internal Common.CommandState State
        {
            get
            {
                return (Common.CommandState)this[commandTable.StateColumn];
            }
            set
            {
                // CheckCondition receives whether the state's numeric value lies from 1 to 10
                // inclusive, and the check runs before the lock is taken.
                AgentAssert.CheckCondition((ushort)value >= 1 && (ushort)value <= 10,
                                            "Valid values for CommandState is 0 thru 8");
                lock (Table)
                {
                    this[commandTable.StateColumn] = value;
                }
            }
        }

        internal string StatusMessage
        {
            get
            {
                return (string)this[commandTable.StatusMessageColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.StatusMessageColumn] = value;
                }
            }
        }
        internal ushort StatusEnumValue
        {
            get
            {
                return (ushort)this[commandTable.StatusEnumValueColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.StatusEnumValueColumn] = value;
                }
            }
        }
        internal ushort Progress
        {
            get
            {
                return (ushort)this[commandTable.ProgressColumn];
            }
            set
            {
                // Progress is treated as a percentage from 0 to 100 and checked before the write.
                AgentAssert.CheckCondition(value >= 0 && value <= 100, "Valid values for OperationType is 0 thru 100");
                lock (Table)
                {
                    this[commandTable.ProgressColumn] = value;
                }
            }
        }
        /// <summary>
        /// CreateHistoryString uses this as the reference point for the elapsed time.
        /// </summary>
        internal DateTime StartTime
        {
            get
            {
                return (DateTime)this[commandTable.StartTimeColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.StartTimeColumn] = value;
                }
            }
        }
        internal DateTime EndTime
        {
            get
            {
                return (DateTime)this[commandTable.EndTimeColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.EndTimeColumn] = value;
                }
            }
        }
        internal DateTime ScheduledDate
        {
            get
            {
                return (DateTime)this[commandTable.ScheduledDateColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.ScheduledDateColumn] = value;
                }
            }
        }
        internal string ProductCode
        {
            get
            {
                return (string)this[commandTable.ProductCodeColumn];
            }
            set
            {
                lock (Table)
                {
                    this[commandTable.ProductCodeColumn] = value;
                }
            }
        }

        #endregion


        internal OperationPhase OperPhase
        {
            get
            {
                return (OperationPhase)this[commandTable.OperationPhaseColumn];
            }
            set
            {
                // The phase's numeric value is checked against the range 0 to 5 before the write.
                AgentAssert.CheckCondition((ushort)value >= 0 && (ushort)value <= 5, "Valid values for Operation Phase is 0 thru 5");
                lock (Table)
                {
                    this[commandTable.OperationPhaseColumn] = value;
                }
            }
        }
    }
}
