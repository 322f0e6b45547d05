/*
 * Stores the contents of a set of working directories in the database under a storage root, in the
 * pre-download, pre-upload, pre-sync and pre-backup phases. The constructor fixes the generic
 * item, the de-duplicated directory list and the storage root. Configure must run before Execute,
 * because Execute logs through the logger and filters on the stage directory that Configure sets.
 * Execute first makes sure the root exists, then handles each directory in turn: it ensures the
 * pseudo-folder, stores every file, writes the index, and only then deletes that folder's files.
 * The outcome is reported only through Status, which is set to failed at the first error or to
 * succeeded at the end.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.GenericArchiving.FileSystem;
using SolreTra.Garvevex.Logging;

namespace SolreTra.Garvevex.GenericArchiving.SpecialCommands
{
    using SolreTra.Garvevex.Upgrading;
    using SolreTra.GarvevexIII;

    using ICreationEx = SolreTra.GarvevexIII.ICreationEx;

    /// <summary>
    /// Moves each working directory's files into the database as Base64 items under a pseudo-folder
    /// named after the directory, then writes a per-folder index listing them. Files are deleted
    /// from disk once the folder's index is stored.
    /// </summary>
    internal class AddFileToGarvevexDatabaseCommand<T> : IArchiveCommand
        where T : class, ICreationEx, IMonitoringAndCommandingCore, IFileRepositoryEx
    {
        /// <summary>
        /// The four pre-phase flags combined; Scope returns this value unchanged.
        /// </summary>
        public const ArchiveCommandScope SupportedScope = ArchiveCommandScope.PreDownload
                                                          | ArchiveCommandScope.PreUpload
                                                          | ArchiveCommandScope.PreSync
                                                          | ArchiveCommandScope.PreArchiveBackup;

        private ILog logger;

        private T genericItem;

        private readonly IFileSystem fileSystemWrapper;

        private ArchiveCommandScope executionScope;

        private string hostStageDirectory;
        private List<string> commandWorkingDirectories;

        private FullyQualifiedReference storageRoot;

        private ArchiveCommandStatus status;
        /// <summary>
        /// FINAL. ApplicationDatabaseBackupCommand sits one step below this, so its zips are
        /// already in a working directory when this command reads the directories.
        /// </summary>
        private ArchiveCommandExecutionPriority executionPriority = ArchiveCommandExecutionPriority.FINAL;
        private Dictionary<string, object> parameters = new Dictionary<string, object>();

        public AddFileToGarvevexDatabaseCommand(T genericItem, List<string> commandWorkingDirectories, IFileSystem fileSystemWrapper = null)
        {
            if (genericItem is null)
                throw new ArgumentNullException("genericItem");

            this.genericItem = genericItem;
            // A null list becomes empty, so Execute then only ensures the root and reports
            // success. Duplicates are removed so that no directory is stored twice in one run.
            this.commandWorkingDirectories = (commandWorkingDirectories ?? new List<string>()).RemoveDuplicates();
            this.fileSystemWrapper = fileSystemWrapper ?? new FileSystem.FileSystem();

            // Computed once; the pseudo-folder references and item references in Execute are all
            // built on its string form.
            storageRoot = GenericItemHelpers<T>.DetermineStorageRoot(genericItem);
        }

        #region IArchiveCommand Members

        public ArchiveCommandExecutionPriority ExecutionPriority => executionPriority;

        public ArchiveCommandScope Scope => SupportedScope;

        public ArchiveCommandStatus Status => status;

        public string CommandWorkingDirectoryPath { get; private set; }

        public Dictionary<String, object> Parameters { get { return parameters; } }

        public void Execute()
        {
            #region // Create the root object for the archive (those that don't already exist):
            // Any non-zero result is a failure. The command stops here before touching any
            // directory.
            var ensureExistsResult = GenericItemHelpers<T>.EnsureStorageRoot(genericItem, storageRoot);
            if (ensureExistsResult != 0)
            {
                logger.Error($"Could not find or create generic archive storage root object: '{storageRoot.ToString()}'.  Status: {ensureExistsResult}.");
                status = ArchiveCommandStatus.ExecuteFailed;
                return;
            }

            logger.Verbose($"Generic archive storage root object created or already exists: '{storageRoot.ToString()}'.");
            #endregion

            // If the "existing" working directory is in the list of stage directories passed in,
            // then we need to not upload that folder to the database.
            if (commandWorkingDirectories.Contains(hostStageDirectory))
            {
                // This changes the field itself, so the stage directory stays excluded if Execute
                // runs again. List.Remove drops only the first match, which is enough once
                // duplicates have been removed.
                commandWorkingDirectories.Remove(hostStageDirectory);
            }

            foreach (var directory in commandWorkingDirectories)
            {
                logger.Warning($"Adding files to Garvevex database from '{directory}'.");

                #region // First, create a pseudo-directory/pseudo-folder in the database:
                var directoryName = fileSystemWrapper.GetNameOfDirectory(directory);
                // An empty name fails the whole command. Folders handled earlier in this run stay
                // stored, and their files stay deleted.
                if (string.IsNullOrEmpty(directoryName))
                {
                    logger.Error($"Invalid directory name: '{directoryName}'.");
                    status = ArchiveCommandStatus.ExecuteFailed;
                    return;
                }

                var directoryReference = GenericItemHelpers<T>.ConvertFileSystemPathToGarvevexReference(directoryName);
                // For example, a root "R" and a converted directory name "Logs" give "R.Logs". The
                // index item inside it then becomes "R.Logs.Logs-$Index", the reference the
                // extract command rebuilds.
                var pseudoFolderReference = storageRoot.ToString() + "." + directoryReference;

                // The helper receives the root string and the raw directory name, while the log
                // messages show the converted reference.
                var ensureDirectoryExistsResult = GenericItemHelpers<T>.EnsurePseudoFolderInDatabase(genericItem, storageRoot.ToString(), directoryName, logger);
                if (ensureDirectoryExistsResult != 0)
                {
                    logger.Error($"Could not find or create working directory storage object: '{pseudoFolderReference}'.  Status: {ensureDirectoryExistsResult}.");
                    status = ArchiveCommandStatus.ExecuteFailed;
                    return;
                }

                logger.Verbose($"Working directory storage object created or already exists: '{pseudoFolderReference}'.");
                #endregion

                // An empty directory still gets an index item, one that lists no files.
                var files = fileSystemWrapper.GetFiles(directory);
                var fileReferences = new List<string>();
                var storedFiles = new List<string>();
                CreateItemStatus returnCode;
                string indexFileContents;
                // On the first failing file the loop stops with ExecuteFailed. Files already
                // stored remain on disk, and no index is written for this folder.
                foreach (var file in files)
                {
                    byte[] fileBytes = fileSystemWrapper.ReadAllBytes(file);
                    // A null or zero-length read leaves this empty, so the item is created with
                    // empty contents.
                    string fileContents = string.Empty;

                    #region // Encode File Bytes to String # //
                    // The file contents are stored as a string, so convert from binary to Base64 string.
                    if (fileBytes != null && fileBytes.Length > 0)
                    {
                        // Base64 writes 4 characters for every 3 bytes, so a 300-byte file becomes
                        // a 400-character string.
                        fileContents = Convert.ToBase64String(fileBytes);
                    }
                    #endregion

                    var fileName = fileSystemWrapper.GetFileName(file, true);
                    // Used only in log messages; the item itself is created from the parent
                    // reference and the raw file name.
                    var fileReference = $"{pseudoFolderReference}.{GenericItemHelpers<T>.ConvertFileSystemPathToGarvevexReference(fileName)}";

                    returnCode = GenericItemHelpers<T>.CreateItemInDatabase(genericItem, pseudoFolderReference, fileName, fileContents, logger);
                    if (returnCode != CreateItemStatus.Success)
                    {
                        logger.Error($"Could not add file to database: '{fileReference}'.");
                        AddAdditionalVerboseLoggingForCreateItemFailures(returnCode, pseudoFolderReference, fileName);
                        status = ArchiveCommandStatus.ExecuteFailed;
                        return;
                    }

                    // The index records converted references, not file names. The extract command
                    // converts them back with ConvertGarvevexReferenceToFileSystemPath.
                    fileReferences.Add(GenericItemHelpers<T>.ConvertFileSystemPathToGarvevexReference(fileName));

                    logger.Verbose($"File added to database: '{fileReference}'.");

                    // Finally, mark the file for removal:
                    // Files are deleted only after the folder's index is stored, so a failure
                    // leaves every file in place.
                    storedFiles.Add(file);
                }

                indexFileContents = GenericItemHelpers<T>.SerializeIndexFile(fileReferences);
                // The item is named "<directoryReference>-$Index".
                // ExtractFileFromGarvevexDatabaseCommand looks it up by the same name, so the two
                // must change together.
                returnCode = GenericItemHelpers<T>.CreateItemInDatabase(genericItem, pseudoFolderReference, directoryReference + "-$Index", indexFileContents, logger);
                if (returnCode != CreateItemStatus.Success)
                {
                    logger.Error($"Could not add index file to database: '{directoryReference + "-$Index"}'.");
                    AddAdditionalVerboseLoggingForCreateItemFailures(returnCode, pseudoFolderReference, directoryReference + "-$Index");
                    status = ArchiveCommandStatus.ExecuteFailed;
                    return;
                }

                // Reached only after every file and the index were stored, so a failure at any
                // earlier step leaves the disk untouched for this folder.
                foreach (var storedFile in storedFiles)
                {
                    logger.Verbose($"Removing file from working directory: '{storedFile}'.");
                    fileSystemWrapper.DeleteFile(storedFile);
                }
            }

            // Status changes only inside Execute, so before the first call it holds the enum's
            // default value.
            status = ArchiveCommandStatus.ExecuteSucceeded;
        }

        /// <summary>
        /// Must be called before Execute. A null logger is replaced by DummyLog, and the reported
        /// working directory is the stage directory itself, not a subfolder.
        /// </summary>
        public void Configure(ArchiveCommandScope executionScope, string hostStageDirectory, ILog logger)
        {
            this.executionScope = executionScope;
            this.hostStageDirectory = hostStageDirectory;
            this.logger = logger ?? new DummyLog();

            CommandWorkingDirectoryPath = hostStageDirectory;
        }

        #endregion

        #region // Helper Functions # //
        /// <summary>
        /// Adds detail after a failed item creation. It returns without logging when either name is
        /// empty, and a status not listed below, such as Success, also logs nothing. Only the
        /// cleanup failure is logged at Error level; the other two go to Verbose because Execute
        /// has already logged an Error for the same item.
        /// </summary>
        private void AddAdditionalVerboseLoggingForCreateItemFailures(CreateItemStatus createResult, string parentReference, string fileName)
        {
            if (string.IsNullOrEmpty(parentReference) || string.IsNullOrEmpty(fileName))
            {
                return;
            }

            var fileReference = GenericItemHelpers<T>.ConvertFileSystemPathToGarvevexReference(fileName);
            var totalReference = $"{parentReference}.{fileReference}";

            switch (createResult)
            {
                case CreateItemStatus.CouldNotCreateObject:
                    logger.Verbose($"Could not add object to database: '{totalReference}'.");
                    break;
                case CreateItemStatus.CouldNotAddFileContents:
                    logger.Verbose($"Could not add file contents to object in database: '{totalReference}'.");
                    break;
                case CreateItemStatus.CouldNotCleanupAfterFailureToAddFileContents:
                    logger.Error($"Could not clean up object in database after failure to write file contents: '{totalReference}'.");
                    break;
            }
        }
        #endregion
    }
}
