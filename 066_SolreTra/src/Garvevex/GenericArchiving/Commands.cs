/*
 * Shared vocabulary for archive operations: flags tagging the stage an archive command applies to,
 * its run status and priority, and the command contract itself. It also holds an internal
 * item-creation result code and a helper contract for generating, zipping, extracting and running
 * database script files. IArchiveCommand pairs Configure, which takes a scope, a host stage
 * directory and a logger, with a parameterless Execute and a Parameters dictionary.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using SolreTra.Garvevex.GenericArchiving.FileSystem;
using SolreTra.Garvevex.Logging;

#endregion // Using Directives

namespace SolreTra.Garvevex.GenericArchiving
{
    #region Enums

    /// <summary>
    /// Each value is a distinct bit, so scopes combine with bitwise OR and are tested with AND; for
    /// example, PreSync | PostSync is 0x30. PreSyncSct and PostSyncSct are 0x800 and 0x1000, out of
    /// declaration order.
    /// </summary>
    [Flags]
    public enum ArchiveCommandScope
    {
        None = 0x00,
        PreDownload = 0x01,
        PostDownload = 0x02,
        PreUpload = 0x04,
        PostUpload = 0x08,
        PreSync = 0x10,
        PostSync = 0x20,
        PreSyncSct = 0x800,
        PostSyncSct = 0x1000,
        PreArchiveBackup = 0x40,
        PostArchiveRestore = 0x80,
        PreArchiveCopy = 0x100,
        PostArchiveCopy = 0x200,
        PostArchiveDelete = 0x400,
        Backup = 0x2000,
        Restore = 0x4000,
        Delete = 0x8000,
        Verify = 0x10000,
        Enumerate = 0x20000,
    }

    public enum ArchiveCommandStatus
    {
        NotStarted,
        ExecuteSucceeded,
        ExecuteFailed
    }

    /// <summary>
    /// Lower values mean earlier or higher priority: Highest is -2 and Lowest is 2, with FIRST at
    /// -3 and FINAL at 3 bracketing them, so an ascending sort by value puts FIRST first and FINAL
    /// last.
    /// </summary>
    public enum ArchiveCommandExecutionPriority
    {
        Lowest = 2,
        Low = 1,
        Normal = 0,
        High = -1,
        Highest = -2,
        FIRST = -3,
        FINAL = 3,
    }

    #endregion // Enums

    #region ArchiveCommand

    public interface IArchiveCommand
    {
        #region Interface Members

        ArchiveCommandExecutionPriority ExecutionPriority { get; }
        ArchiveCommandScope Scope { get; }
        ArchiveCommandStatus Status { get; }

        string CommandWorkingDirectoryPath { get; }

        Dictionary<string, object> Parameters { get; }
        void Configure(ArchiveCommandScope executionScope, string hostStageDirectory, ILog logger);
        void Execute();

        #endregion
    } // ArchiveCommand

    #endregion // ArchiveCommand

    internal enum CreateItemStatus
    {
        Ok,
        /// <summary>
        /// Success is an alias of Ok, so the two compare equal.
        /// </summary>
        Success = Ok,
        InvalidStorageConfiguration,
        CouldNotCreateObject,
        CouldNotAddFileContents,


        // NOTE: when this command fails, the lower-level methods should be checked...   EG. The AddOrUpdateFileContents may fail as well as a CleanupAfterFailure...
        CouldNotCleanupAfterFailureToAddFileContents,
    }

    #region ScriptingHelper

    public interface IDatabaseScriptHelper
    {
        bool GenerateAndZipScriptFiles(string databaseName, string scriptDirectoryRoot);

        bool ExtractAndExecuteScriptFiles(string databaseName, string scriptDirectoryRoot);
    }

    #endregion // ScriptingHelper

} // SolreTra.Garvevex.GenericArchiving
