using System;
using System.Reflection;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using SolreTra.Garvevex.Logging;
using SolreTra.Garvevex.GenericArchiving.FileSystem;
using SolreTra.Garvevex.GenericArchiving.SpecialCommands;
using SolreTra.GarvevexIII;

namespace SolreTra.Garvevex.GenericArchiving
{
    /// <summary>
    /// The main controlling logic for orchestrating Generic Archiving command pipeline executions.
    /// Commands implement IArchiveCommand and are loaded at runtime from the plugin directory.
    /// </summary>
    public class Archiver<T> where T : class, ICreationEx, IMonitoringAndCommandingCore, IFileRepositoryEx
    {

        /// <summary>
        /// The type list is static, so it is shared by every Archiver built with the same T;
        /// plugins are scanned only once per closed generic type, and later instances reuse
        /// whatever the first one found.
        /// </summary>
        private static List<Type> commandTypes = new List<Type>();
        /// <summary>
        /// Static and never cleared: a command added through ManuallyRegisterCommand joins the
        /// pipeline of every later Archiver of this T, and the same instance is configured again on
        /// each run.
        /// </summary>
        private static List<IArchiveCommand> manualCommandsForTesting = new List<IArchiveCommand>();
        private const string pluginDirectoryName = "Plugins";
        private ArchiveCommandComparer comparer = new ArchiveCommandComparer();
        private ILog logger;
        private IFileSystem fileSystemWrapper;
        private IDatabaseScriptHelper databaseScriptHelper;

        private List<IArchiveCommand> registeredCommands;
        private ArchiveCommandScope registeredCommandsScope;
        private string hostStageDirectory;
        private string xmsOrArchiveConnectionString;
        private T genericItem;
        private string commandPluginsDirectory;

        /// <summary>
        /// Constructor of the Archiving environment.
        /// </summary>
        /// <param name="hostStageDirectory">The current/local staging directory that the plugins can make use of.</param>
        /// <param name="xmsOrArchiveConnectionString">The connection string to the XMS or XMA SQL Database Catalog.</param>
        /// <param name="genericItem">The generic item.</param>
        /// <param name="logger">The logger.  If not provided, we spew everything to null.</param>
        /// <param name="fileSystemWrapper">Injected file system operation class.  For internal unit testing only.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public Archiver(string hostStageDirectory, string xmsOrArchiveConnectionString, T genericItem, ILog logger, IFileSystem fileSystemWrapper = null) : 
            this (hostStageDirectory, xmsOrArchiveConnectionString, genericItem, logger, new MockDatabaseScriptHelper(), fileSystemWrapper)
        {
        }

        /// <summary>
        /// Constructor of the Archiving environment.
        /// </summary>
        /// <param name="hostStageDirectory">The current/local staging directory that the plugins can make use of.</param>
        /// <param name="xmsOrArchiveConnectionString">The connection string to the XMS or XMA SQL Database Catalog.</param>
        /// <param name="genericItem">The generic item.</param>
        /// <param name="logger">The logger.  If not provided, we spew everything to null.</param>
        /// <param name="databaseScriptHelper">Generates or runs SQL DB back-end scripts.</param>
        /// <param name="fileSystemWrapper">Injected file system operation class.  For internal unit testing only.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public Archiver(string hostStageDirectory, string xmsOrArchiveConnectionString, T genericItem, ILog logger, IDatabaseScriptHelper databaseScriptHelper, IFileSystem fileSystemWrapper = null)
        {
            // Only the connection string and the generic item are checked; a null stage directory
            // is not rejected here.
            if (string.IsNullOrEmpty(xmsOrArchiveConnectionString))
            {
                throw new ArgumentNullException("xmsOrArchiveConnectionString");
            }

            if (null == genericItem)
            {
                throw new ArgumentNullException("genericItem");
            }

            this.hostStageDirectory = hostStageDirectory;
            // Path.Combine throws on a null stage directory, so the constructor fails before any
            // logging happens.
            this.commandPluginsDirectory = System.IO.Path.Combine(this.hostStageDirectory, pluginDirectoryName);
            this.xmsOrArchiveConnectionString = xmsOrArchiveConnectionString;
            this.genericItem = genericItem;
            this.databaseScriptHelper = databaseScriptHelper;

            // When nothing is injected, the real file system and a no-op log stand in, so later
            // code never has to null-check either field.
            this.fileSystemWrapper = fileSystemWrapper ?? new FileSystem.FileSystem();
            this.logger = logger ?? new DummyLog();

            this.logger.Verbose("Stage directory: " + this.hostStageDirectory);
            this.logger.Verbose("Plugin directory: " + this.commandPluginsDirectory);
            // The connection string is masked before it is logged so that a password or pwd value
            // never appears in the log.
            this.logger.Verbose("Connection string: '" + GeneralPurposeHelpers.MaskConnectionStringPasswordForLogging(this.xmsOrArchiveConnectionString) + "'");
            this.logger.Verbose("Generic Item: " + this.genericItem.GetType().FullName);

            // Registration runs from the constructor, so a plugin directory created after the
            // first Archiver of this T has scanned it is not picked up.
            RegisterCommands();
        }

        /// <summary>
        /// From the configured plugin directory path we will load and register plugins in the
        /// runtime environment.
        /// </summary>
        private void RegisterCommands()
        {
            // An already filled list means an earlier instance, or a test, has registered types;
            // scanning again would add every type twice.
            if (null != commandTypes && commandTypes.Count > 0)
            {
                // previously cached or being registered by convention testing...
                return;
            }

            // A missing plugin directory is not an error; the pipeline then holds only manual and
            // special commands.
            if (!fileSystemWrapper.DirectoryExists(this.commandPluginsDirectory))
            {
                return;
            }
            
            Assembly pluggin = null;
            logger.Warning(string.Format("Loading generic archiving commands from '{0}'", commandPluginsDirectory));
            string[] dlls = fileSystemWrapper.GetFiles(this.commandPluginsDirectory, "*.dll", System.IO.SearchOption.TopDirectoryOnly);
            foreach (string s in dlls)
            {
                logger.Info(string.Format("Attempting to load generic archiving commands from assembly '{0}'", s));
                try
                {
                    // Loading by AssemblyName lets the loader resolve the assembly's identity, so
                    // a plugin whose identity is already loaded is not loaded again from this
                    // path.
                    pluggin = Assembly.Load(AssemblyName.GetAssemblyName(s));
                }
                catch (Exception ex)
                {
                    logger.Error(string.Format("Error loading assembly from '{0}'", s), ex);
                    // A DLL that cannot be loaded is logged and skipped, so one bad file does not
                    // stop the others from registering.
                    continue;
                }

                if (pluggin is null || pluggin.GetExportedTypes() is null || pluggin.GetExportedTypes().Length == 0)
                {
                    logger.Verbose(string.Format("No public classes found in assembly '{0}'", s));
                    continue;
                }

                Type[] types = pluggin.GetExportedTypes();
                bool foundOne = false;
                foreach (Type tt in types)
                {
                    try
                    {
                        // Only concrete types are registered, because Activator.CreateInstance
                        // later needs an instantiable class with a public parameterless
                        // constructor.
                        if (typeof(IArchiveCommand).IsAssignableFrom(tt) && !tt.IsAbstract)
                        {
                            foundOne = true;
                            RegisterCommandType(tt);
                        }
                    }
                    catch (Exception ex)
                    {
                        logger.Error(string.Format("Error loading type '{0}' from assembly '{1}'", tt.Name, s), ex);
                    }
                }

                if (!foundOne)
                {
                    logger.Verbose(string.Format("No IArchiveCommand implementations found in assembly '{0}'", s));
                }
            }
        }

        /// <summary>
        /// Register a one-time specific command type to the internal library of loaded commands.
        /// </summary>
        /// <param name="commandType">A concrete implementation of IArchiveCommand.</param>
        private void RegisterCommandType(Type commandType)
        {
            if (commandType is null)
            {
                return;
            }
            this.logger.Verbose(string.Format("Registering command type '{0}'.", commandType.Name));
            // No duplicate check is made here; the guard at the top of RegisterCommands is the
            // only thing that prevents double registration.
            Archiver<T>.commandTypes.Add(commandType);
        }

        /// <summary>
        /// From our cache of loaded commands, find those that are scoped appropriately
        /// for the executing thread.  If we need to instantiate, instantiate now.
        /// </summary>
        /// <param name="executionScope">Backup, Restore, Delete, Enumerate, Verify</param>
        /// <returns>List of commands to execute in the pipeline.</returns>
        private List<IArchiveCommand> GetRegisteredCommandsForScope(ArchiveCommandScope executionScope)
        {
            // Each call creates fresh command instances, so per-run state such as Parameters
            // starts empty for plugin commands.
            List<IArchiveCommand> satisfyingCommands = new List<IArchiveCommand>();
            List<string> commandWorkingDirectories = new List<string>();
            if (null != Archiver<T>.commandTypes && Archiver<T>.commandTypes.Count > 0)
            {
                foreach (Type cmdType in Archiver<T>.commandTypes)
                {
                    IArchiveCommand cmd = Activator.CreateInstance(cmdType) as IArchiveCommand;
                    if (null != cmd)
                    {
                        // Configure must run before the scope test, because the working directory
                        // path only exists after configuration.
                        cmd.Configure(executionScope, hostStageDirectory, logger); // need to do this always for the working directory property to init.
                        // A command is kept only when its Scope flags contain every flag of the
                        // requested scope and it has a working directory. For example, a command
                        // with Scope Backup|Restore is kept for Backup but not for Backup|Delete.
                        if ((cmd.Scope & executionScope) == executionScope && !String.IsNullOrEmpty(cmd.CommandWorkingDirectoryPath))
                        {
                            // we allow filtering by commands to execute now.  needed so that the entire directory doesn't have -every- command
                            // when it only needs some of them for a test.
                            commandWorkingDirectories.Add(cmd.CommandWorkingDirectoryPath);
                            satisfyingCommands.Add(cmd); // collection is re-ordered below.
                        }
                        else
                        {
                            // its reference will be cleaned up.
                            cmd = null;
                        }
                    }
                }
            }

            // Manual commands are added before the sort, so the comparer orders them together with
            // plugin commands.
            RegisterManuallyAddedCommandsForTesting(executionScope, satisfyingCommands, commandWorkingDirectories);

            // The special commands are added after the sort, so their first or last positions are
            // not disturbed by the comparer.
            satisfyingCommands.Sort(comparer); // our enum values are meaningful
            // The working-directory list is filled before the special commands run, because the
            // extract and add commands are built with it to know which directories to move.
            RegisteredSpecialCommandsForScope(executionScope, satisfyingCommands, commandWorkingDirectories);
            return satisfyingCommands;
        }

        /// <summary>
        /// Configuration commands that need to go either first or last in the pipeline.
        /// </summary>
        /// <param name="executionScope"></param>
        /// <param name="registered"></param>
        private void RegisteredSpecialCommandsForScope(ArchiveCommandScope executionScope, List<IArchiveCommand> registered, List<string> commandWorkingDirectories)
        {
            // This holds only when executionScope is a subset of Backup|Restore|Delete; a scope
            // that includes Enumerate or Verify skips the restore command.
            if (((ArchiveCommandScope.Backup | ArchiveCommandScope.Restore | ArchiveCommandScope.Delete) & executionScope) == executionScope)
            {
                ApplicationDatabaseRestoreCommand restoreCommand = new ApplicationDatabaseRestoreCommand(xmsOrArchiveConnectionString, databaseScriptHelper, fileSystemWrapper);
                restoreCommand.Configure(executionScope, hostStageDirectory, logger);
                commandWorkingDirectories.Add(restoreCommand.CommandWorkingDirectoryPath);
                // The database restore command goes first, but the extract command inserted below
                // at index 0 then runs before it.
                registered.Insert(0, restoreCommand);
            }

            if (((ArchiveCommandScope.Backup) & executionScope) == executionScope)
            {
                ApplicationDatabaseBackupCommand backupCommand = new ApplicationDatabaseBackupCommand(this.xmsOrArchiveConnectionString, databaseScriptHelper, fileSystemWrapper);
                backupCommand.Configure(executionScope, hostStageDirectory, logger);
                commandWorkingDirectories.Add(backupCommand.CommandWorkingDirectoryPath);
                // The database backup runs after every plugin command; it comes before the
                // add-file command that is appended below.
                registered.Add(backupCommand);
            }

            if (((ArchiveCommandScope.Backup | ArchiveCommandScope.Restore | ArchiveCommandScope.Enumerate | ArchiveCommandScope.Verify) & executionScope) == executionScope)
            {
                // The extract command gets the working-directory list, including the database
                // command directories just added, so it can fill them before they are used.
                ExtractFileFromGarvevexDatabaseCommand<T> extractGenericFileCommand = 
                    new ExtractFileFromGarvevexDatabaseCommand<T>(this.genericItem, commandWorkingDirectories, this.fileSystemWrapper);
                extractGenericFileCommand.Configure(executionScope, hostStageDirectory, logger);
                // The extract command is inserted last at index 0, so it always leads the pipeline
                // when its scope applies.
                registered.Insert(0, extractGenericFileCommand);
            }

            if (((ArchiveCommandScope.Restore | ArchiveCommandScope.Backup | ArchiveCommandScope.Delete | ArchiveCommandScope.Verify) & executionScope) == executionScope)
            {
                AddFileToGarvevexDatabaseCommand<T> addGenericFileCommand =
                    new AddFileToGarvevexDatabaseCommand<T>(this.genericItem, commandWorkingDirectories, this.fileSystemWrapper);
                addGenericFileCommand.Configure(executionScope, hostStageDirectory, logger);
                // The add-file command is appended last, so it stores archive files only after
                // every other command has written them.
                registered.Add(addGenericFileCommand);
            }
        }

        /// <summary>
        /// Certain use cases may call for manually registering a command without convention or convention testing support.
        /// Hook it into our format of registered commands and set its archive "workspace" where possible/appliable.
        /// </summary>
        /// <param name="executionScope"></param>
        /// <param name="registered"></param>
        /// <param name="commandWorkingDirectories"></param>
        private void RegisterManuallyAddedCommandsForTesting(ArchiveCommandScope executionScope, List<IArchiveCommand> registered, List<string> commandWorkingDirectories)
        {
            // The null check is defensive; the static field is initialised where it is declared.
            if (null != manualCommandsForTesting)
            {
                foreach (IArchiveCommand command in  manualCommandsForTesting)
                {
                    if ((command.Scope & executionScope) == executionScope)
                    {
                        command.Configure(executionScope, hostStageDirectory, logger);
                        commandWorkingDirectories.Add(command.CommandWorkingDirectoryPath);
                        registered.Add(command);
                    }
                }
            }
        }

        /// <summary>
        /// The command is shared through a static list, so this registration affects every Archiver
        /// of this T, not only this instance.
        /// </summary>
        public void ManuallyRegisterCommand (IArchiveCommand command)
        {
            manualCommandsForTesting.Add(command);
        }

        /// <summary>
        /// Gets the list of abstract commands that have registered for or implement a given scope for Generic Archive execution.
        /// </summary>
        /// <param name="executionScope">Backup, Restore, Delete, Enumerate, Verify.</param>
        /// <returns>List of commands.</returns>
        public List<IArchiveCommand> GetRegisteredCommands(ArchiveCommandScope executionScope)
        {
            // The list is cached per scope: a later call with a different scope rebuilds it for
            // that scope.
            if (null == registeredCommands || registeredCommandsScope != executionScope)
            {
                registeredCommands = GetRegisteredCommandsForScope(executionScope);
                registeredCommandsScope = executionScope;
            }
            return this.registeredCommands;
        }

        /// <summary>
        /// Execute the local pipeline of abstract archiving commands.
        /// </summary>
        /// <param name="executionScope">Backup, Restore, Delete, Enumerate, Verify.</param>
        /// <param name="parameters">A grouping of key-value pairs that may indicate execution parameters.</param>
        /// <returns>If any of the commands in the pipeline were not successful, return false.</returns>
        public bool Execute(ArchiveCommandScope executionScope, Dictionary<string, object> parameters = null)
        {
            if (executionScope == ArchiveCommandScope.None)
            {
                // A None scope is a no-op success, so callers need no special case.
                return true;
            }

            string strEnableArchiving = ConfigurationManager.AppSettings["EnableArchiveFeature"];
            // The comparison ignores case, so "true", "True" and "TRUE" all enable the feature;
            // any other value, or a missing key, disables it.
            String strToLower = String.IsNullOrEmpty(strEnableArchiving) ? "" : strEnableArchiving.ToUpper();
            if (String.IsNullOrEmpty(strEnableArchiving) || strToLower != "TRUE")
            {
                this.logger.Warning(string.Format("Generic archiving execution is disabled.  To enable it, add a config setting for EnableArchiveFeature with the value set to true."));
                // A disabled feature reports success, so callers cannot tell a skipped run from a
                // completed one.
                return true;
            }
            this.logger.Warning(string.Format("Generic archiving execution is enabled and will proceed now.  To disable it, remove the config setting for EnableArchiveFeature or set the value to something other than true."));

            List<IArchiveCommand> cmds = GetRegisteredCommands(executionScope);
            if (null == cmds || cmds.Count <= 0)
            {
                // no commands registered? maybe that's allowable for certain use cases.  treat it as if it worked.
                return true;
            }

            // A missing parameter dictionary is treated as empty, so the copy loop below needs no
            // null check.
            parameters = null == parameters ? new Dictionary<string, object>() : parameters;

            bool success = true;
            foreach (IArchiveCommand command in cmds)
            {
                foreach (KeyValuePair<string, object> parameter in parameters)
                {
                    // Dictionary.Add throws on a key that is already present. That happens with
                    // manual commands, which are reused across runs with the same parameters.
                    command.Parameters.Add(parameter.Key, parameter.Value);
                }

                this.logger.Warning(string.Format("Executing command '{0}'.", command.GetType().Name));
                // Execution does not stop when a command fails; every command runs, and only the
                // combined result reflects the failure.
                command.Execute();
                switch (command.Status)
                {
                    case ArchiveCommandStatus.ExecuteSucceeded:
                        this.logger.Info(string.Format("Command '{0}' succeeded.", command.GetType().Name));
                        break;
                    case ArchiveCommandStatus.ExecuteFailed:
                        this.logger.Error(string.Format("Command '{0}' failed.", command.GetType().Name));
                        break;
                    default:
                        this.logger.Error(string.Format("Command '{0}' status indicates that it has not been executed.", command.GetType().Name));
                        break;
                }

                // The result is the AND of all statuses; any status other than ExecuteSucceeded,
                // including not executed, makes the run fail.
                success &= command.Status == ArchiveCommandStatus.ExecuteSucceeded;
            }

            return success;
        }
    }
}
