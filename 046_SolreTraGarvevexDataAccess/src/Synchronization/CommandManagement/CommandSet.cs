namespace SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    using System.IO;
    using System.Net.NetworkInformation;
    using System.Text;
    using System.Xml;
    using SolreTra.Garvevex.DataAccess.DataTypes;
    using SolreTra.Garvevex.DataAccess.Synchronization.Common;
    using SolreTra.GarvevexIII.Constants;

    /// <summary>
    /// A wrapper class containing CommandTable and exposing all the methods which operate on
    /// CommandTable like adding, deleting and changing the state of commands. This is very much
    /// similar to a typed DataSet because this contains a typed DataTable and provides typed collection and
    /// methods to access the table, like the add, delete and change state methods.
    /// </summary>
    internal class CommandSet : DataSet
    {
        /// <summary>
        /// Class name constant for logging purposes.
        /// </summary>
        private static string className = "CommandSet";
        
        /// <summary>
        /// The one (1) instance of CommandManager.
        /// </summary>
        private readonly Manager manager;
       
        /// <summary>
        /// The CommandTable.
        /// </summary>
        private readonly CommandTable commandTable;                     

        /// <summary>
        /// Mac Address of client read from network card.
        /// </summary>
        internal static readonly string ClientId = GetClientId();

        /// <summary>
        /// Initializes a new instance of the CommandSet class.
        /// </summary>
        internal CommandSet()
        {
            try
            {
                this.DataSetName = "CommandSet";
                // Invariant culture keeps number and date formatting in the XML independent of the
                // machine locale.
                this.Locale = CultureInfo.InvariantCulture;
                this.Namespace = "http://vendor.example/GarvevexIII/WebServices/Aimgt/SynchronizationAgent/";

                this.commandTable = new CommandTable();
                this.Tables.Add(this.commandTable);

                // The table must exist and be in the DataSet before Manager is built on it; the
                // timer is set up before Initialize runs.
                this.manager = new Manager(this.commandTable);
                this.manager.InitializeTimer();
                this.manager.Initialize();
            }
            catch (Exception ex)
            {
                AgentLog.WriteError(className, "CommandSet", AgentString.Get("Err0138") + ex.ToString());
                throw new AgentException(AgentString.Get("Err0138") + ex.Message, ex);
            }

            AgentLog.WriteTrace(className, "CommandSet", AgentString.Get("Trace0024"));
        }

        /// <summary>
        /// Returns the mac address of the client machine.
        /// </summary>
        /// <returns>Client Machine MacAddress.</returns>
        private static string GetClientId()
        {    
            string clientId;

            try
            {
                NetworkInterface[] nics = NetworkInterface.GetAllNetworkInterfaces();
                foreach (NetworkInterface ni in nics)
                {
                    if (ni.NetworkInterfaceType == NetworkInterfaceType.Ethernet)
                    {
                        // The first Ethernet adapter found is used, with bytes written as
                        // colon-separated hex pairs, for example 00:1A:2B:3C:4D:5E.
                        clientId = BitConverter.ToString(ni.GetPhysicalAddress().GetAddressBytes()).Replace('-', ':');

                        AgentLog.WriteTrace("CommandSet", "GetClientId", string.Format(AgentString.Get("Trace0025"), clientId));
                        return clientId;
                    }
                }
            }
            catch (Exception ex)
            {
                AgentLog.WriteError("CommandSet", "GetClientId", ex.ToString());
            }

            // With no Ethernet adapter, or if enumeration fails, a random GUID is used, so the id
            // changes on every process start.
            clientId = Guid.NewGuid().ToString();

            AgentLog.WriteTrace("CommandSet", "GetClientId", string.Format(AgentString.Get("Trace0026"), clientId));
            return clientId;
        }

        /// <summary>
        /// Adds a new command to the CommandTable.
        /// </summary>
        /// <param name="commandList">List of new commands to be added to the CommandTable.</param>
        internal void AddCommand(List<UserCommand> commandList)
        {
            Status status = Status.RC_OK;
            string error = string.Empty;

            // A failed add does not stop the loop; the remaining commands are still added, and
            // only the last error is reported after scheduling.
            foreach (UserCommand command in commandList)
            {
                try
                {
                    this.commandTable.Add(command);
                }
                catch (Exception ex)
                {
                    status = Status.COMMAND_HANDLING_FACADE_E_NOT_CONFIGURED;
                    error = ex.Message;
                    AgentLog.WriteError(className, "AddCommand", AgentString.Get("Err0124") + ex.ToString());
                }
            }

            // Schedule all added commands
            this.RescheduleTimers(DataViewRowState.Added);

            if (status != Status.RC_OK)
            {
                throw new AgentException(status, error);
            }
        }

        /// <summary>
        /// Deletes commands from the CommandTable.
        /// </summary>
        internal void DeleteProcessedCommands()
        {
            this.commandTable.DeleteCommands();
        }
         
        /// <summary>
        /// Change the state of commands present in the CommandTable.
        /// For information about changing the state of command refer CommandAction class.
        /// </summary>
        /// <param name="newState">Command(s) will be changed to this state.</param>
        internal void ChangeCommandState(CommandAction newState)
        {            
            try
            {
                this.commandTable.ChangeState(newState);
            }
            finally
            {
                // Reschedule all modified commands
                this.RescheduleTimers(DataViewRowState.ModifiedCurrent);
            }
        }

        /// <summary>
        /// Checks if there is at least one command in the provided row state
        /// and reschedule to process those commands.
        /// It is called after adding new command or changing the state of commands.
        /// </summary>
        /// <param name="state">The state of commands.</param>
        private void RescheduleTimers(DataViewRowState state)
        {
            Command[] set = this.commandTable.GetAffectedCommands(state);
            // The manager is woken only when rows are pending, and only if it is not already busy.
            if (set.Length > 0)
            {
                this.manager.RescheduleTimerIfNotBusy();
            }
        }

        /// <summary>
        /// Returns the CommandTable representing the commands. The returned 
        /// CommandTable contains commands based on the passed in properties.        
        /// </summary>
        /// <param name="statusParam">The object passed as part of GetCommandStatus method.</param>
        /// <returns>The CommandTable representing commands.</returns>
        internal UnprocessedXml GetStatus(SolreTra.Garvevex.DataAccess.DataTypes.Command statusParam)
        {
            CommandStatus statusCommand = null;
            try
            {
                statusCommand = new CommandStatus(statusParam);

                Command[] commands = null;             
                switch (statusCommand.StatusType)
                {
                    case StatusType.ModifiedCurrent:                        
                        // Commands are read before AcceptChanges, because accepting resets Added
                        // and Modified rows to Unchanged; afterwards a ModifiedCurrent query
                        // returns only changes made since the previous query.
                        commands = this.commandTable.GetAffectedCommands(DataViewRowState.Added | DataViewRowState.ModifiedCurrent);
                        break;

                    case StatusType.EntireSet:                      
                        commands = this.commandTable.GetAffectedCommands(DataViewRowState.CurrentRows);
                        break;

                    // An unrecognized status type returns the empty status set rather than an
                    // error.
                    default:
                        return new UnprocessedXml(this.ConvertDataSetToXml(statusCommand.StatusSet));
                }

                if (commands.Length > 0)
                {
                    // AcceptChanges runs only when rows were found, and it runs before the rows
                    // are copied into the status set.
                    this.commandTable.AcceptChanges();
                    statusCommand.AddToStatusSet(commands);
                }

                return new UnprocessedXml(this.ConvertDataSetToXml(statusCommand.StatusSet));
            }
            catch (Exception ex)
            {
                string error = ex.Message;
                AgentLog.WriteError(className, "GetStatus", AgentString.Get("Err0124") + ex.ToString());
                // The original exception type and status are lost; every failure is reported as
                // UNDEFINEDSTATUS with the message alone.
                throw new AgentException(Status.UNDEFINEDSTATUS, error);
            }
        }

        /// <summary>
        /// Changes the CommandTable containing set of commands to string.
        /// </summary>
        /// <param name="dataSet">It is CommandTable.</param>
        /// <returns>The string representing the CommandTable.</returns>
        private string ConvertDataSetToXml(DataSet dataSet)
        {
            try
            {
                using (MemoryStream stream = new MemoryStream())
                {
                    // UTF8Encoding(false) writes no byte-order mark, so the returned string has no
                    // leading BOM character.
                    using (XmlWriter writer = new XmlTextWriter(stream, new UTF8Encoding(false)))
                    {
                        // The wrapper element gives the output one root named xml around the
                        // DataSet element.
                        writer.WriteStartElement("xml");
                        dataSet.WriteXml(writer, XmlWriteMode.IgnoreSchema);
                        writer.WriteEndElement();
                    }

                    return Encoding.UTF8.GetString(stream.ToArray());
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("TransformData: " + e.Message, e); 
            }
        }
    }
}
