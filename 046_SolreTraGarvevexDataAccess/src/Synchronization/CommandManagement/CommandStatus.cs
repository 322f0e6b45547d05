namespace SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement
{
    using System;
    using System.Data;
    using System.Globalization;
    using SolreTra.Garvevex.DataAccess.DataTypes;
    using SolreTra.Garvevex.DataAccess.Synchronization.Common;

    /// <summary>
    /// Calls created the CommandStatis on the time of calling GetCommandStatus method. Internally
    /// this class checks what type of commands is to be processed, i.e. the new commands added,
    /// commands in a particular state or all the commands.
    /// </summary>
    internal class CommandStatus
    {        
        /// <summary>
        /// Type recently added command.
        /// </summary>
        private readonly StatusType statusType;

        /// <summary>
        /// The status DataSet.
        /// </summary>
        private readonly DataSet statusSet;

        /// <summary>
        /// The status DataTable.
        /// </summary>
        private DataTable statusTable;

        /// <summary>
        /// Initializes a new instance of the CommandStatus class.
        /// </summary>
        /// <param name="statusParam">The object passed as part of GetCommandStatus method.</param>
        internal CommandStatus(SolreTra.Garvevex.DataAccess.DataTypes.Command statusParam)
        {
            try
            {
                CommandParameter[] parameters = statusParam.Parameters;
                // The first parameter must be a boxed ushort; a boxed value of any other type
                // fails to unbox and is reported as Err0111.
                this.statusType = (StatusType)(ushort) parameters[0].Value;
            }
            catch (Exception ex)
            {
                AgentLog.WriteError(typeof(CommandStatus), "CommandStatus", AgentString.Get("Err0111") + ex.ToString());
                throw new AgentException(AgentString.Get("Err0111") + ex.Message, ex);
            }

            this.statusSet = new DataSet("CommandStatus");
            this.statusSet.Tables.Add(this.CreateStatusTable());
        }

        /// <summary>
        /// Copies selected fields of each command into a new status row; the values are snapshots,
        /// so later changes to the commands do not show here.
        /// </summary>
        internal void AddToStatusSet(Command[] commands)
        {
            foreach (Command command in commands)
            {
                DataRow row = this.statusSet.Tables[0].NewRow();

                row["Progress"] = (short)command.Progress;
                // The short is stored in a string column, so the XML carries the numeric value as
                // text rather than the name of the state.
                row["CommandState"] = (short)command.State;
                row["StatusMessage"] = command.StatusMessage;
                row["StatusEnumValue"] = (short)command.StatusEnumValue;
                row["Operation"] = (short)command.Operation;

                // Network Number
                row["NetworkNumber"] = (short)command.NetworkNumber;

                // Mac Address
                row["MacAddress"] = (short)command.MacAddress;

                // Product Code
                row["ProductCode"] = command.ProductCode;

                // Unique command Id
                row["CommandId"] = (int)command.CommandID;

                // Router Mac Address
                row["RouterMacAddress"] = (int)command.RouterMacAddress;

                // InstanceNumber 
                row["InstanceNumber"] = command.InstanceNumber;

                // Add current row to CommandTable
                this.statusSet.Tables[0].Rows.Add(row);       

                // The second copy of InstanceNumber fills the sixth placeholder of the format
                // string.
                AgentLog.WriteTrace(typeof(CommandStatus), "AddToStatusSet", string.Format(CultureInfo.CurrentUICulture, AgentString.Get("Trace0028"), command.MacAddress.ToString(), command.RouterMacAddress.ToString(), command.InstanceNumber.ToString(), command.StatusMessage, command.Progress.ToString(), command.InstanceNumber.ToString()));
            }
        }

        /// <summary>
        /// Creates status DataTable.
        /// Creates DataColumns and assigns an appropriate MappingType to it. 
        /// It then adds those columns to statusTable.
        /// </summary>
        /// <returns>status DataTable.</returns>
        private DataTable CreateStatusTable()
        {
            // Every column is mapped as an attribute, so each command becomes one empty row
            // element carrying its values as attributes.
            this.statusTable = new DataTable("row");
            this.statusTable.Columns.Add("Progress", typeof(short)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("CommandState", typeof(string)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("StatusMessage", typeof(string)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("StatusEnumValue", typeof(short)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("Operation", typeof(string)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("NetworkNumber", typeof(short)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("MacAddress", typeof(short)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("ProductCode", typeof(string)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("CommandId", typeof(int)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("RouterMacAddress", typeof(short)).ColumnMapping = MappingType.Attribute;
            this.statusTable.Columns.Add("InstanceNumber", typeof(uint)).ColumnMapping = MappingType.Attribute;
            // CurrentBackgroundFile is never set by AddToStatusSet, so it is left out of each row.
            this.statusTable.Columns.Add("CurrentBackgroundFile", typeof(GarvevexBACoid)).ColumnMapping = MappingType.Attribute;
            return this.statusTable;
        }

        /// <summary>
        /// Gets the type of command need to be processed.
        /// </summary>
        internal StatusType StatusType
        {
            get { return this.statusType; }
        }

        /// <summary>
        /// Gets statusSet. This DataSet represents commands which are fetched from the commandTable.
        /// These commands which are fetched from the commandTable depends upon the type of command 
        /// passed through statusParam i.e. all the commands from the table or uncommitted commands or commands 
        /// in different state like unprocessed,processed, failed.. etc.
        /// </summary>
        internal DataSet StatusSet
        {
            get { return this.statusSet; }
        }
    }
}
