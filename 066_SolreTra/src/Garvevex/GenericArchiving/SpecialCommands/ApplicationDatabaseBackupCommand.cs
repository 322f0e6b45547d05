/*
 * Backs up the SQL Server databases named in text files before upload or sync. Configure sets the
 * working directory to "ApplicationDatabases" under the stage directory and creates it, and
 * Execute must run after Configure. Execute reads every database name from the .txt files in the
 * "Config" subfolder, checks each name with DatabaseExists, and passes existing databases to the
 * script helper, which writes its output into the working directory. DatabaseExists reports a
 * failed check through the databaseCheckFailed field instead of through its return value, and
 * Execute reads that field right after the call, so the two calls must stay paired. The first
 * failure deletes every zip in the working directory and ends the command with ExecuteFailed.
 */
using SolreTra.Garvevex.Logging;
using SolreTra.Garvevex.GenericArchiving.FileSystem;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;

namespace SolreTra.Garvevex.GenericArchiving.SpecialCommands
{
    using SolreTra.Garvevex.Upgrading;

    internal class ApplicationDatabaseBackupCommand : IArchiveCommand
    {
        /// <summary>
        /// Only PreUpload and PreSync; the restore command covers the matching post phases.
        /// </summary>
        public const ArchiveCommandScope SupportedScope = ArchiveCommandScope.PreUpload
                                                          | ArchiveCommandScope.PreSync;

        private ILog logger;

        private readonly IDatabaseScriptHelper databaseScriptHelper;
        private readonly IFileSystem fileSystemWrapper;

        private ArchiveCommandScope executionScope;
        private string hostStageDirectory;
        private readonly string xmsOrArchiveConnectionString;

        private ArchiveCommandStatus status;
        /// <summary>
        /// Reset at the start of every DatabaseExists call and set only when that call throws, so
        /// it describes only the most recent check.
        /// </summary>
        private bool databaseCheckFailed;
        /// <summary>
        /// Together with the constant below, the name lists are read from
        /// &lt;stage&gt;/ApplicationDatabases/Config.
        /// </summary>
        private const string commandWorkingDirectoryName = "ApplicationDatabases";
        private const string configWorkingDirectoryName = "Config";

        /// <summary>
        /// One step before FINAL, so the zips are written before AddFileToGarvevexDatabaseCommand
        /// stores the working directories.
        /// </summary>
        private ArchiveCommandExecutionPriority executionPriority = ArchiveCommandExecutionPriority.FINAL - 1;
        private readonly Dictionary<string, object> parameters = new Dictionary<string, object>();

        public ApplicationDatabaseBackupCommand(string xmsOrArchiveConnectionString, IDatabaseScriptHelper databaseScriptHelper, IFileSystem fileSystemWrapper = null)
        {
            // A null or empty connection string is rejected at construction, since both the
            // existence check and the backup depend on it.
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
            // CommandWorkingDirectoryPath stays null until Configure runs, and Path.Combine throws
            // on null, so Configure is a precondition.
            var configWorkingDirectoryPath = Path.Combine(this.CommandWorkingDirectoryPath, configWorkingDirectoryName);

            // With no Config folder there is nothing listed to back up, and this counts as
            // success.
            if(!fileSystemWrapper.DirectoryExists(configWorkingDirectoryPath))
            {
                status = ArchiveCommandStatus.ExecuteSucceeded;
                logger.Info("The directory does not exist. No text files were found that list databases to backup.");
                return;
            }

            // Only top-level .txt files are read. Each line is treated as one database name.
            var textFiles = fileSystemWrapper.GetFiles(configWorkingDirectoryPath, "*.txt", SearchOption.TopDirectoryOnly);
            foreach (var textFile in textFiles)
            {
                var allDbNameLines = fileSystemWrapper.ReadAllLines(textFile);
                // A blank line matches no row in sys.databases, so it is logged as not found and
                // skipped.
                foreach (var dbName in allDbNameLines)
                {
                    // A missing database does not fail the command. A failed backup of an
                    // existing database, or a database that could not be checked, does.
                    if(DatabaseExists(dbName) || databaseCheckFailed)
                    {
                        var backupSuccess = !databaseCheckFailed && BackupDatabase(dbName);
                        if (!backupSuccess)
                        {
                            // Remove any files that have been written with each failure and exit with fail status
                            try
                            {
                                var zipWorkingDirectoryPath = this.CommandWorkingDirectoryPath;
                                // This deletes every top-level zip in the working directory. That
                                // includes zips written earlier in this run for other databases
                                // and any other zips already there.
                                var allBackupFiles = fileSystemWrapper.GetFiles(zipWorkingDirectoryPath, "*.zip", SearchOption.TopDirectoryOnly);
                                foreach (var backupZip in allBackupFiles)
                                {
                                    fileSystemWrapper.DeleteFile(backupZip);
                                }
                            }
                            catch
                            {
                                // A cleanup error is only logged; the command still ends with
                                // ExecuteFailed.
                                logger.Error("Error in cleaning up backup files after a backup failed.");
                            }
                            status = ArchiveCommandStatus.ExecuteFailed;
                            return;
                        }
                    }
                    else
                    {
                        logger.Info($"The '{dbName}' database was not backed up since it was not found. Other database backups will continue.");
                    }
                }
            }
            status = ArchiveCommandStatus.ExecuteSucceeded;
            logger.Info("All Database Backups Completed.");
        }

        /// <summary>
        /// Returns the script helper's result. Any exception becomes false, with SQL errors logged
        /// separately from the others.
        /// </summary>
        public bool BackupDatabase(string dbName)
        {
            bool result;
            try
            {
                result = databaseScriptHelper.GenerateAndZipScriptFiles(dbName, this.CommandWorkingDirectoryPath);
                if(result)
                {
                    logger.Info($"Succesful Backup of '{dbName}'.");
                }
                else
                {
                    logger.Error($"Backup of '{dbName}' failed. Aborting database backup process.");
                }
            }
            catch (SqlException ex)
            {
                result = false;
                logger.Error($"SQL Error During Backup of '{dbName}'.", ex);
            }
            catch (Exception ex)
            {
                result = false;
                logger.Error($"Error During Backup of '{dbName}'.", ex);
            }
            return result;
        }

        public bool DatabaseExists(string dbName)
        {
            bool result;
            databaseCheckFailed = false;
            try
            {
                using (var cmd = new SqlCommand())
                {
                    using (var cnn = new SqlConnection())
                    {
                        cnn.ConnectionString = xmsOrArchiveConnectionString;
                        cnn.Open();
                        // sys.databases is queried from master, so the check works whichever
                        // database the connection string names. The name is passed as a parameter.
                        cnn.ChangeDatabase("master");
                        cmd.Connection = cnn;
                        cmd.CommandText = "SELECT database_id FROM sys.databases WHERE Name = @dbName";
                        cmd.Parameters.AddWithValue("@dbName", dbName);
                        cmd.CommandType = CommandType.Text;
                        // ExecuteScalar returns null when no row matches, and dbExists then stays
                        // 0. A row with database_id 5 parses to 5 and gives true.
                        object dbObject = cmd.ExecuteScalar();
                        int dbExists = 0;
                        if(dbObject != null)
                        {
                            int.TryParse(dbObject.ToString(), out dbExists);
                        }
                        result = dbExists > 0;
                    }
                }

                if(!result)
                {
                    logger.Warning($"The database '{dbName}' was not found to backup.");
                }
            }
            catch (Exception ex)
            {
                // Any failure, such as a refused connection or a failed login, returns false and
                // sets the flag, which Execute treats as a backup failure.
                result = false;
                databaseCheckFailed = true;
                logger.Error($"The database '{dbName}' could not be checked due to exception. Aborting database backup process.", ex);
            }
            return result;
        }

        public void Configure(ArchiveCommandScope executionScope, string hostStageDirectory, ILog logger)
        {
            this.executionScope = executionScope;
            this.hostStageDirectory = hostStageDirectory;
            this.logger = logger ?? new DummyLog();

            // The working directory is created here if missing, so Execute only has to check for
            // the Config subfolder.
            this.CommandWorkingDirectoryPath = Path.Combine(hostStageDirectory, commandWorkingDirectoryName);

            if (!fileSystemWrapper.DirectoryExists(this.CommandWorkingDirectoryPath))
            {
                fileSystemWrapper.CreateDirectory(this.CommandWorkingDirectoryPath);
            }
        }
        #endregion
    }
}
