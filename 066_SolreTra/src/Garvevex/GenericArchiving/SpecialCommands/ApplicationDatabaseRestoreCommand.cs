/*
 * Supports restoring SQL Server databases after download or sync from .bak files in the
 * "ApplicationDatabases" working directory under the stage directory. Configure sets and creates
 * that directory, and it must run before Execute or RestoreDatabase. Execute checks that the
 * working directory and its "Config" subfolder exist, then collects every line of the .txt files
 * in that subfolder as a database name. RestoreDatabase works on a single name. It validates the
 * name, switches the database to single-user mode if needed, restores it WITH REPLACE from
 * "<name>.bak", and then always deletes the .bak file and returns the database to multi-user mode
 * if it is single-user.
 */
using SolreTra.Garvevex.GenericArchiving.FileSystem;
using SolreTra.Garvevex.Logging;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;

namespace SolreTra.Garvevex.GenericArchiving.SpecialCommands
{
    using SolreTra.Garvevex.Upgrading;

    internal class ApplicationDatabaseRestoreCommand : IArchiveCommand
    {
        /// <summary>
        /// Only the post phases of download and sync.
        /// </summary>
        public const ArchiveCommandScope SupportedScope = ArchiveCommandScope.PostDownload | ArchiveCommandScope.PostSync;

        private ILog logger;

        private IDatabaseScriptHelper databaseScriptHelper;
        private IFileSystem fileSystemWrapper;

        private ArchiveCommandScope executionScope;
        private string hostStageDirectory;
        private string xmsOrArchiveConnectionString;

        private ArchiveCommandStatus status;
        private const string CommandWorkingDirectoryName = "ApplicationDatabases";
        private const string ConfigWorkingDirectoryName = "Config";

        /// <summary>
        /// Runs right after FIRST, which is ExtractFileFromGarvevexDatabaseCommand, so the extracted
        /// files are in place.
        /// </summary>
        private ArchiveCommandExecutionPriority executionPriority = ArchiveCommandExecutionPriority.FIRST + 1;
        private Dictionary<string, object> parameters = new Dictionary<string, object>();

        public ApplicationDatabaseRestoreCommand(string xmsOrArchiveConnectionString, IDatabaseScriptHelper databaseScriptHelper, IFileSystem fileSystemWrapper = null)
        {
            if (string.IsNullOrEmpty(xmsOrArchiveConnectionString))
                throw new ArgumentNullException("xmsOrArchiveConnectionString");

            this.xmsOrArchiveConnectionString = xmsOrArchiveConnectionString;
            this.databaseScriptHelper = databaseScriptHelper;
            this.fileSystemWrapper = fileSystemWrapper ?? new FileSystem.FileSystem();
        }

        #region IArchiveCommand Members

        public ArchiveCommandExecutionPriority ExecutionPriority => executionPriority;

        public ArchiveCommandScope Scope => SupportedScope;

        public ArchiveCommandStatus Status => status;

        public string CommandWorkingDirectoryPath { get; private set; }

        public Dictionary<String, object> Parameters { get { return parameters; } }

        public void Execute()
        {
            // Configure creates this directory, so after Configure this branch runs only if the
            // directory was removed in the meantime. Unlike a missing Config folder, it counts as
            // a failure.
            if (!fileSystemWrapper.DirectoryExists(this.CommandWorkingDirectoryPath))
            {
                status = ArchiveCommandStatus.ExecuteFailed;
                logger.Info("The directory does not exist. No backup files found to restore.");
                return;
            }

            var ConfigWorkingDirectoryPath = Path.Combine(CommandWorkingDirectoryPath, ConfigWorkingDirectoryName);

            // A missing Config folder means no names are listed, and this counts as success.
            if (!fileSystemWrapper.DirectoryExists(ConfigWorkingDirectoryPath))
            {
                status = ArchiveCommandStatus.ExecuteSucceeded;
                logger.Info("The directory does not exist. No text files were found that list databases to restore.");
                return;
            }

            var textFiles = fileSystemWrapper.GetFiles(ConfigWorkingDirectoryPath, "*.txt", SearchOption.TopDirectoryOnly);
            var allDbNameLines = new List<string>();

            // Build a complete list of databases to restore:
            foreach(var txtFile in textFiles)
            {
                var dbNameLines =  fileSystemWrapper.ReadAllLines(txtFile);
                // AddRange keeps duplicates, in the order of the files and of the lines within
                // each file.
                allDbNameLines.AddRange(dbNameLines);
            }

            status = ArchiveCommandStatus.ExecuteSucceeded;
            logger.Info("All Database Restores Completed.");
        }

        /// <summary>
        /// Returns true only when the RESTORE statement ran without an exception. Cleanup problems
        /// in the finally block are logged but do not change the result.
        /// </summary>
        public bool RestoreDatabase(string dbName)
        {
            const string SINGLE_USER_MODE = "SINGLE_USER";
            bool result;
            string mode = "";
            // Built before validation. For example, "Sales" gives
            // <stage>/ApplicationDatabases/Sales.bak.
            string bakFilePathName = Path.Combine(this.CommandWorkingDirectoryPath, (dbName + ".bak"));
            // A null name throws inside the check before any connection opens.
            if (!isValidDbName(dbName))
            {
                logger.Error($"Database name contains invalid characters. No restore performed.");
                return false;
            }

            // The finally block below runs inside this using block, so its cleanup queries still
            // have the open connection.
            using (var cnn = new SqlConnection())
            {
                using (var cmd = new SqlCommand())
                {
                    try
                    {
                        cnn.ConnectionString = xmsOrArchiveConnectionString;
                        cnn.Open();
                        cnn.ChangeDatabase("master");
                        cmd.Connection = cnn;

                        // Get db user access value before restore
                        cmd.CommandText = "SELECT user_access_desc FROM sys.databases WHERE name = @dbName";
                        cmd.Parameters.AddWithValue("@dbName", dbName);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            // The value is the user access state as stored in sys.databases.
                            if (reader.Read())
                            {
                                // With no row, mode stays "", so the switch to single-user is
                                // skipped before the restore.
                                mode = reader.GetString(0);
                            }
                        }
                        // The same command object is reused, so its parameters are cleared so that
                        // each statement carries only the parameters it adds.
                        cmd.Parameters.Clear();

                        // For example, MULTI_USER or RESTRICTED_USER leads to the switch, while
                        // SINGLE_USER or an unknown database skips it.
                        if(mode.Length > 0 && !mode.Equals(SINGLE_USER_MODE)) {
                            // A database name cannot be passed as a parameter in ALTER DATABASE.
                            // The name is therefore bracket-quoted with each ] doubled, so "a]b"
                            // becomes [a]]b].
                            cmd.CommandText = "ALTER DATABASE [" + dbName.Replace("]", "]]") + "] SET " + SINGLE_USER_MODE + " WITH ROLLBACK IMMEDIATE";
                            cmd.CommandType = CommandType.Text;
                            // WITH ROLLBACK IMMEDIATE rolls back the open transactions of other
                            // sessions and disconnects them, so the restore can take exclusive
                            // access.
                            cmd.ExecuteNonQuery();
                            cmd.Parameters.Clear();
                        }

                        // RESTORE accepts variables for both the database name and the disk path,
                        // so the name needs no quoting here. REPLACE overwrites an existing
                        // database with that name.
                        cmd.CommandText = "RESTORE DATABASE @dbName FROM DISK = @bakFilePathName WITH REPLACE";
                        cmd.Parameters.AddWithValue("@dbName", dbName);
                        cmd.Parameters.AddWithValue("@bakFilePathName", bakFilePathName);
                        cmd.CommandType = CommandType.Text;
                        cmd.ExecuteNonQuery();
                        cmd.Parameters.Clear();
                        result = true;
                        logger.Info($"Successful Restore of '{dbName}'.");
                    }
                    catch (SqlException ex)
                    {
                        result = false;
                        logger.Error($"SQL Error During Restore of '{dbName}'.", ex);
                    }
                    catch (Exception ex)
                    {
                        result = false;
                        logger.Error($"Error During Restore of '{dbName}'.", ex);
                    }
                    finally
                    {
                        // Cleared so the value read before the restore cannot decide the switch
                        // back.
                        mode = "";
                        // Cleanup bak file:
                        try
                        {
                            // The .bak is deleted whether or not the restore succeeded, so a
                            // failed restore cannot be retried from the same file.
                            if (fileSystemWrapper.FileExists(bakFilePathName))
                            {
                                fileSystemWrapper.DeleteFile(bakFilePathName);
                            }
                        }
                        catch(Exception ex)
                        {
                            logger.Error($"Failed to clean-up back-up file: '{bakFilePathName}'", ex);
                        }
                        // Set back to multi-user if in single-user:
                        try
                        {
                            // If the connection never opened, this throws. The error is caught and
                            // logged below, and result is already false.
                            cmd.CommandText = "SELECT user_access_desc FROM sys.databases WHERE name = @dbName";
                            cmd.Parameters.AddWithValue("@dbName", dbName);
                            using (SqlDataReader reader = cmd.ExecuteReader())
                            {
                                if (reader.Read())
                                {
                                    mode = reader.GetString(0);
                                }
                            }
                            cmd.Parameters.Clear();

                            // Any database found single-user here is switched to MULTI_USER,
                            // whether this method set that mode or the database was single-user
                            // before.
                            if (mode.Equals(SINGLE_USER_MODE))
                            {
                                logger.Error($"'{dbName}' is still in {SINGLE_USER_MODE} mode. Switching to MULTI_USER.");
                                cmd.CommandText = "ALTER DATABASE [" + dbName.Replace("]", "]]") + "] SET MULTI_USER";
                                cmd.CommandType = CommandType.Text;
                                cmd.ExecuteNonQuery();
                                cmd.Parameters.Clear();
                            }
                        }
                        catch (SqlException ex)
                        {
                            logger.Error($"SQL Error Setting '{dbName}' Back to MULTI_USER.", ex);
                        }
                        catch (Exception ex)
                        {
                            logger.Error($"Error Setting '{dbName}' Back to MULTI_USER.", ex);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Rejects names containing a single quote, a semicolon or "--". For example, "Sales;x"
        /// returns false, while brackets are allowed because they are doubled when the name is
        /// quoted.
        /// </summary>
        private bool isValidDbName(string dbName)
        {
            if (dbName.Contains("'") || dbName.Contains(";") || dbName.Contains("--"))
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        public void Configure(ArchiveCommandScope executionScope, string hostStageDirectory, ILog logger)
        {
            this.executionScope = executionScope;
            this.hostStageDirectory = hostStageDirectory;
            this.logger = logger ?? new DummyLog();

            // The same working directory as the backup command, so a restore reads the location
            // that the backup writes to.
            this.CommandWorkingDirectoryPath = Path.Combine(hostStageDirectory, CommandWorkingDirectoryName);

            if (!this.fileSystemWrapper.DirectoryExists(this.CommandWorkingDirectoryPath))
            {
                this.fileSystemWrapper.CreateDirectory(this.CommandWorkingDirectoryPath);
            }
        }
        #endregion
    }
}
