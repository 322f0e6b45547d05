/*
 * Writes files back to working directories from the items and indexes that
 * AddFileToGarvevexDatabaseCommand stored, in the post-download, post-upload, post-sync and
 * post-restore phases. Configure must run before Execute, which logs through the logger it sets.
 * Execute first makes sure the storage root exists, then rebuilds each directory's index reference
 * and reads the index. Each listed item is fetched, decoded and written under the name converted
 * back from its reference. Only a failure of the storage root check sets ExecuteFailed; a missing
 * or empty index just skips that directory.
 */
using SolreTra.Garvevex.Logging;
using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.GenericArchiving.SpecialCommands
{
    using SolreTra.Garvevex.Upgrading;
    using SolreTra.GarvevexIII;

    using ICreationEx = SolreTra.GarvevexIII.ICreationEx;

    /// <summary>
    /// Reverse of AddFileToGarvevexDatabaseCommand. For each directory it reads the folder's index
    /// item, then writes every listed item back to disk, decoded from Base64.
    /// </summary>
    internal class ExtractFileFromGarvevexDatabaseCommand<T> : IArchiveCommand
        where T : class, ICreationEx, IMonitoringAndCommandingCore, IFileRepositoryEx
    {
        public const ArchiveCommandScope SupportedScope = ArchiveCommandScope.PostDownload
                                                          | ArchiveCommandScope.PostUpload
                                                          | ArchiveCommandScope.PostSync
                                                          | ArchiveCommandScope.PostArchiveRestore;

        private ILog logger;

        private T genericItem;

        private readonly FileSystem.IFileSystem fileSystemWrapper;

        private ArchiveCommandScope executionScope;

        private string hostStageDirectory;

        private List<string> commandWorkingDirectories;

        private FullyQualifiedReference storageRoot;

        private ArchiveCommandStatus status;
        /// <summary>
        /// FIRST, so that ApplicationDatabaseRestoreCommand at FIRST + 1 finds the extracted files.
        /// </summary>
        private ArchiveCommandExecutionPriority executionPriority = ArchiveCommandExecutionPriority.FIRST;
        private Dictionary<string, object> parameters = new Dictionary<string, object>();

        public ExtractFileFromGarvevexDatabaseCommand(T genericItem, List<string> commandWorkingDirectories, FileSystem.IFileSystem fileSystemWrapper = null)
        {
            if (genericItem is null)
                throw new ArgumentNullException("genericItem");

            this.genericItem = genericItem;
            this.fileSystemWrapper = fileSystemWrapper ?? new FileSystem.FileSystem();

            // A null list becomes empty, and duplicates are removed so no directory is extracted
            // twice.
            this.commandWorkingDirectories = (commandWorkingDirectories ?? new List<string>()).RemoveDuplicates();
            storageRoot = GenericItemHelpers<T>.DetermineStorageRoot(genericItem);
        }

        #region IArchiveCommand Members

        public ArchiveCommandExecutionPriority ExecutionPriority => executionPriority;

        /// <summary>
        /// These flags are repeated here instead of returning SupportedScope, so a change to either
        /// one must also be made in the other.
        /// </summary>
        public ArchiveCommandScope Scope => ArchiveCommandScope.PostDownload
                                            | ArchiveCommandScope.PostUpload
                                            | ArchiveCommandScope.PostSync
                                            | ArchiveCommandScope.PostArchiveRestore;

        public ArchiveCommandStatus Status => status;

        public string CommandWorkingDirectoryPath { get; private set; }

        public Dictionary<String, object> Parameters { get { return parameters; } }

        public void Execute()
        {
            #region // Create the root object for the archive (those that don't already exist):
            var ensureExistsResult = GenericItemHelpers<T>.EnsureStorageRoot(this.genericItem, storageRoot);
            if (ensureExistsResult != 0)
            {
                logger.Error($"Could not find or create generic archive storage root object: '{storageRoot.ToString()}'.  Status: {ensureExistsResult}.");
                status = ArchiveCommandStatus.ExecuteFailed;
                return;
            }

            logger.Verbose($"Generic archive storage root object exists: '{storageRoot.ToString()}'.");
            #endregion

            foreach (var directory in commandWorkingDirectories)
            {
                logger.Warning($"Extracting files to Garvevex database to '{directory}'.");

                // Created up front so that the file writes below have a target folder.
                if (!fileSystemWrapper.DirectoryExists(directory))
                {
                    fileSystemWrapper.CreateDirectory(directory);
                }

                var directoryReference = GenericItemHelpers<T>.ConvertFileSystemPathToGarvevexReference(this.fileSystemWrapper.GetNameOfDirectory(directory));
                var pseudoFolderReference = storageRoot.ToString() + "." + directoryReference;
                // This mirrors the add command. A root "R" and a directory whose converted name is
                // "Logs" give "R.Logs.Logs-$Index".
                var indexFileReference = pseudoFolderReference + "." + directoryReference + "-$Index";

                var serializedFileList = GenericItemHelpers<T>.GetItemFromDatabase(genericItem, indexFileReference);
                // ":EMPTY:" is compared regardless of case; the directory is skipped without
                // failing the command.
                if(serializedFileList.Equals(":EMPTY:", StringComparison.InvariantCultureIgnoreCase))
                {
                    logger.Warning($"Index file is empty: '{indexFileReference}'.");
                    continue;
                }
                var fileReferences = GenericItemHelpers<T>.DeserializeIndexFile(serializedFileList);

                // A null or empty list is logged as an error, but the loop moves on and the
                // command can still succeed.
                if (fileReferences is null || fileReferences.Count <= 0)
                {
                    logger.Error($"Could not retrive index file for file extraction: '{directoryReference + "-$Index"}'.");
                    continue;
                }

                foreach (var file in fileReferences)
                {
                    // Blank entries in the index are skipped.
                    if(!String.IsNullOrEmpty(file))
                    {
                        var fileReference = pseudoFolderReference + "." + file;
                        // The variable is reused here to hold the file's Base64 content.
                        serializedFileList = GenericItemHelpers<T>.GetItemFromDatabase(genericItem, fileReference);
                        if (serializedFileList.Equals(":EMPTY:", StringComparison.InvariantCultureIgnoreCase))
                        {
                            logger.Warning($"Retrieved file is empty: '{fileReference}'.");
                            // An empty item is written as a zero-length file.
                            serializedFileList = string.Empty;
                        }

                        // Content that is not valid Base64 makes FromBase64String throw a
                        // FormatException, which leaves Execute.
                        byte[] fileBytes = Convert.FromBase64String(serializedFileList ?? string.Empty);

                        logger.Verbose($"File retrieved from database: '{fileReference} ({fileBytes.Length} bytes)'.");

                        // The index stores converted references, so each one is converted back to
                        // a file name before it is joined to the directory.
                        var newFileName = fileSystemWrapper.PathCombine(directory, GenericItemHelpers<T>.ConvertGarvevexReferenceToFileSystemPath(file));
                        fileSystemWrapper.WriteAllBytes(newFileName, fileBytes);

                        logger.Verbose($"File added to working directory: '{newFileName}'.");
                    }
                }

            }

            // Reached even when directories were skipped for an empty or unreadable index.
            status = ArchiveCommandStatus.ExecuteSucceeded;
        }

        public void Configure(ArchiveCommandScope executionScope, string hostStageDirectory, ILog logger)
        {
            this.executionScope = executionScope;
            this.hostStageDirectory = hostStageDirectory;
            this.logger = logger ?? new DummyLog();

            // The working directory reported is the stage directory itself; the directories to
            // fill come from the constructor's list.
            CommandWorkingDirectoryPath = hostStageDirectory;
        }

        #endregion
    }
}
