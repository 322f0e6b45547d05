namespace SolreTra.Garvevex.DataAccess.Synchronization.CommandManagement
{
    using System;
    using System.Collections.Generic;
    using SolreTra.Garvevex.DataAccess.DataTypes;
    using SolreTra.Garvevex.DataAccess.Synchronization.Common;
    using SolreTra.GarvevexIII.Constants;

    /// <summary>
    /// The job of the class is to pass the requests between the Command Manager service and the clients
    /// like Garvevex Server, Garvevex Lincense Manager etc on to the CommandSet. Status queries are
    /// serialized by acquiring a lock on the CommandTable type.
    /// </summary>
    internal class CommandServer
    {        
        #region Static Private Instance

        /// <summary>
        /// An instance of CommandSet.
        /// </summary>
        private static CommandSet commandSet;

        #endregion Static Private Instance

        /// <summary>
        /// Initializes a new instance of the CommandServer class.
        /// </summary>
        internal CommandServer()
        {
            // commandSet is static, so each new CommandServer replaces the set, table and timers
            // used by every instance, and commands queued in the old set are no longer reachable.
            commandSet = new CommandSet();
        }

        /// <summary>
        /// Serializes the request coming from the client to add new command(s).
        /// </summary>
        /// <param name="listOfCmds">List of commands passed by the client.</param>
        /// <returns>Status of this call.</returns>
        internal StatusResult AddNewCommand(GarvevexListOf listOfCmds)
        {         
            AgentLog.WriteTrace(typeof(CommandServer), "AddNewCommand", AgentString.Get("Trace0019"));
            
            // Failures never propagate to the client; every exception is turned into a
            // StatusResult, with AgentException keeping its own status and anything else mapped to
            // UNDEFINEDSTATUS.
            StatusResult returnStatus;
            try
            {
                List<UserCommand> cmds = this.ParseAddRequest(listOfCmds);
                commandSet.AddCommand(cmds);

                returnStatus = this.createResult(Status.RC_OK, string.Empty);
            }
            catch (AgentException ex)
            {
                returnStatus = this.createResult(ex.Status, ex.Message);
            }
            catch (Exception ex)
            {
                returnStatus = this.createResult(Status.UNDEFINEDSTATUS, ex.Message);
            }                     

            return returnStatus;
        }
        
        /// <summary>
        /// Serializes the request coming from the client to query the command status.
        /// </summary>
        /// <param name="statusParam">The parameter as part of this method call.</param>
        /// <returns>The output of this method call.</returns>
        internal QueryResult GetCommandStatus(SolreTra.Garvevex.DataAccess.DataTypes.Command statusParam)
        {
            // Locking on the CommandTable type serializes status queries across all instances; add
            // and change-state calls do not take this lock, so they can run alongside a query.
            lock (typeof(CommandTable))
            {
                AgentLog.WriteTrace(typeof(CommandServer), "GetCommandStatus", AgentString.Get("Trace0020"));

                // The result starts as a dependencies-not-running failure and is overwritten only
                // if GetStatus returns.
                QueryResult result = new QueryResult(Status.SERVICE_E_DEPENDENCIES_NOT_RUNNING, new UnprocessedXml());
                try
                {
                    result.RecordSetXML = commandSet.GetStatus(statusParam);
                    result.ResultCode = Status.RC_OK;
                    result.ErrorMessage = string.Empty;
                }
                catch (AgentException ex)
                {
                    result.ErrorMessage = ex.Message;
                    result.ResultCode = ex.Status;
                }
                catch (Exception ex)
                {
                    result.ErrorMessage = ex.Message;
                    result.ResultCode = Status.UNDEFINEDSTATUS;
                }

                // Processed commands are deleted only after their status has been read, so a
                // client sees the final state once before the row disappears.
                try
                {
                    commandSet.DeleteProcessedCommands();
                }
                catch (AgentException ex)
                {
                    // A delete failure overwrites the status of an otherwise successful query,
                    // although the XML already read is still returned.
                    result.ErrorMessage = ex.Message;
                    result.ResultCode = ex.Status;
                }
                catch (Exception ex)
                {
                    result.ErrorMessage = ex.Message;
                    result.ResultCode = Status.UNDEFINEDSTATUS;
                }

                return result;
            }
        }

        /// <summary>
        /// Serializes the request coming from the client to change the state of command(s).
        /// </summary>
        /// <param name="changeStateParam">The paramenter passed by the client.</param>
        /// <returns>The status of this call.</returns>
        internal StatusResult ChangeCommandState(SolreTra.Garvevex.DataAccess.DataTypes.Command changeStateParam)
        {
            AgentLog.WriteTrace(typeof(CommandServer), "ChangeCommandState", AgentString.Get("Trace0069"));

            StatusResult returnStatus;
            try
            {              
                // Parsing fails before any command is touched, so a bad request changes no state.
                CommandAction newState = this.parseChangeStateRequest(changeStateParam);
                commandSet.ChangeCommandState(newState);

                returnStatus = this.createResult(Status.RC_OK, string.Empty);
            }
            catch (AgentException ex)
            {
                returnStatus = this.createResult(ex.Status, ex.Message);
            }
            catch (Exception ex)
            {
                returnStatus = this.createResult(Status.UNDEFINEDSTATUS, ex.Message);
            }

            AgentLog.WriteTrace(typeof(CommandServer), "ChangeCommandState", AgentString.Get("Trace0021"));
            return returnStatus;
        }

        /// <summary>
        /// Takes the input coming from the client at the time of adding new command and parses the 
        /// information to get useful information.
        /// </summary>
        /// <param name="listOfCmds">Collection of command(s) to be added.</param>
        /// <returns>The parsed list of commands.</returns>
        private List<UserCommand> ParseAddRequest(GarvevexListOf listOfCmds)
        {
            AgentLog.WriteTrace(typeof(CommandServer), "ParseAddRequest", "Parsing input request from client.");

            List<UserCommand> cmds = new List<UserCommand>();

            try
            {
                // An empty list is rejected; the status passed with the check is RC_OK, and the
                // caught exception is rewrapped as an AgentException.
                AgentAssert.CheckCondition(listOfCmds.Count > 0, AgentString.Get("Err0112"), (int)Status.RC_OK);
                // One timestamp is taken for the whole batch, so all commands added in one call
                // share the same server time.
                DateTime serverTimestamp = DateTime.Now;

                for (int i = 0; i < listOfCmds.Count; ++i)
                {
                    // Each element must be a DataTypes.Command; any other type throws an
                    // InvalidCastException, which rejects the whole batch because no command has
                    // been added yet.
                    UserCommand newcommand = new UserCommand((SolreTra.Garvevex.DataAccess.DataTypes.Command)listOfCmds[i], serverTimestamp);
                    cmds.Add(newcommand);
                }

                AgentLog.WriteTrace(typeof(CommandServer), "ParseAddRequest", AgentString.Get("Trace0022"));
                
                return cmds;
            }
            catch (Exception ex)
            {
                AgentLog.WriteError(typeof(CommandServer), "ParseAddRequest", AgentString.Get("Err0111") + ex.ToString());
                throw new AgentException(AgentString.Get("Err0111") + ex.Message, ex);
            }
        }

        /// <summary>
        /// Takes the input coming from the client at the time of changing state of commands and 
        /// parses the information to get useful information.
        /// </summary>
        /// <param name="changeStateParam">The object passed as part of ChangeCommandState method.</param>
        /// <returns>The state to which commands need to be changed.</returns>
        private CommandAction parseChangeStateRequest(SolreTra.Garvevex.DataAccess.DataTypes.Command changeStateParam)
        {
            AgentLog.WriteTrace(typeof(CommandServer), "parseChangeRequest", AgentString.Get("Trace0024"));

            try
            {
                // The first parameter must be a CustomSerializableGarvevexEnum whose ElementId is
                // the action; a missing parameter or a different type throws and becomes Err0111.
                CommandAction result = (CommandAction)(((CustomSerializableGarvevexEnum)changeStateParam.Parameters[0].Value).ElementId);
                // Only values from Cancel through ContinueSubnetOperation are accepted, so this
                // range depends on the declaration order of CommandAction.
                AgentAssert.CheckCondition(result >= CommandAction.Cancel && result <= CommandAction.ContinueSubnetOperation, AgentString.Get("Err0105"), (int)Status.RC_OK);
                return result;
            }
            catch (Exception ex)
            {
                AgentLog.WriteError(typeof(CommandServer), "parseChangeStateRequest", AgentString.Get("Err0111") + ex.ToString());
                throw new AgentException(AgentString.Get("Err0111") + ex.Message, ex);
            }
        }

        /// <summary>
        /// Creates the StatusResult object.
        /// </summary>
        /// <param name="status">The status enum.</param>
        /// <param name="message">The status message which will goes the client.</param>
        /// <returns>The created StatusResult object.</returns>
        private StatusResult createResult(Status status, string message)
        {
            return new StatusResult(status, message);
        }
    }
}
