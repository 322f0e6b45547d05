/*
 * Unpacks license archives into folders under the system temp directory and returns the text of
 * the license files found in them, recursing into archives nested inside. ExtractAndListFiles
 * picks an extractor by extension. The zip, rar and 7z paths unpack to disk and then call
 * ProcessExtractedFiles, which reads .txt files and calls ExtractAndListFiles again for any nested
 * archive. The gz path decompresses in memory. Texts accumulate in the shared filecontentList, and
 * files that cannot be used are recorded in InvalidFileLicenseActivate with a message; both lists
 * are reset only when a top-level call starts.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Diagnostics;
using Schematrix;
using Evvedor.Ui.Model;
using Evvedor.Common.Logging;
namespace Evvedor.Ui.Services
{
    /// <summary>
    /// An instance carries state across calls: filecontentList, InvalidFileLicenseActivate and
    /// tempArchivePath are shared by every nested call made from one top-level ExtractAndListFiles.
    /// </summary>
    public class ArchiveExtractor : IArchiveExtractor
    {
        /// <summary>
        /// The supported ValidExtensionsList .
        /// </summary>
        public static readonly IList<string> ValidExtensionsList = new List<string>() { ".zip", ".7z", ".rar", ".gz" };
        /// <summary>
        /// Gets or sets the files that could not be processed.
        /// </summary>
        public IList<MultipleLicenseActivateResponse> InvalidFileLicenseActivate { get; set; } = new List<MultipleLicenseActivateResponse>();
        private ILogger logger;
        /// <summary>
        /// Collects license texts from the whole extraction, including nested archives;
        /// ExtractAndListFiles returns this same list rather than a copy.
        /// </summary>
        private List<string> filecontentList;
        /// <summary>
        /// Base folder for the next extraction. It starts as the system temp path and is replaced
        /// by each call's extract folder, so a nested archive unpacks inside its parent's folder,
        /// e.g. %TEMP%\a for a.zip and %TEMP%\a\b for b.7z inside it. It is not reset afterwards,
        /// so a later call on the same instance builds beneath the last folder used.
        /// </summary>
        private string tempArchivePath;
        /// <summary>
        /// Returns the collection of Supported ValidExtensions.
        /// </summary>
        /// <value>ValidExtensions.</value>
        public IList<string> ValidExtensions
        {
            // Returns the shared static list itself, so a change made through it affects every
            // instance.
            get { return ValidExtensionsList; }
        }
        public ArchiveExtractor(ILogger logger)
        {
            // Every failure path below logs through this logger, so a null one is rejected up
            // front.
            if (logger == null)
            {
                throw new ArgumentNullException("logger");
            }

            this.logger = logger;
            this.filecontentList = new List<string>();
            this.tempArchivePath = Path.GetTempPath();
        }

        /// <summary>
        /// Extracts filecontent data from Archive.
        /// </summary>
        /// <param name="archivePath">The path to the archivew</param>
        /// <returns><see cref="IEnumerable{string}"/> </returns>
        public IEnumerable<string> ExtractAndListFiles(string archivePath, bool isNestedArchive = false)
        {
            // A nested call keeps what the outer call has gathered so far; only a top-level call
            // starts with empty results.
            if (!isNestedArchive)
            {
                filecontentList.Clear();
                InvalidFileLicenseActivate.Clear();
            }
            // The folder is named after the archive without its extension, so 'licenses.zip'
            // extracts to <base>\licenses.
            string extractPath = Path.Combine(tempArchivePath, Path.GetFileNameWithoutExtension(archivePath));
            this.tempArchivePath = extractPath;
            // Extension matching is case-insensitive here. An extension that matches none of the
            // four adds nothing and records no error.
            if (Path.GetExtension(archivePath).Equals(".zip", StringComparison.OrdinalIgnoreCase))
            {
                filecontentList.AddRange(ExtractZipFile(archivePath, extractPath));
            }
            else if (Path.GetExtension(archivePath).Equals(".rar", StringComparison.OrdinalIgnoreCase))
            {
                filecontentList.AddRange(ExtractRarFile(archivePath, extractPath));
            }
            else if (Path.GetExtension(archivePath).Equals(".7z", StringComparison.OrdinalIgnoreCase))
            {
                filecontentList.AddRange(Extract7zFile(archivePath, extractPath));
            }
            else if (Path.GetExtension(archivePath).Equals(".gz", StringComparison.OrdinalIgnoreCase))
            {
                filecontentList.AddRange(ExtractGzFile(archivePath, extractPath));
            }
            // The extracted tree is removed recursively once its text has been read; the gz path
            // writes nothing to this folder.
            if (Directory.Exists(extractPath))
            {
                Directory.Delete(extractPath, true);
            }
            return filecontentList.AsEnumerable<string>();
        }
        /// <summary>
        /// Read License TXT file data.
        /// </summary>
        /// <param name="filePath">file path</param>
        /// <returns>Return License fileContent as string.</returns>
        public string ReadLicenseFile(string filePath)
        {
            // File.ReadAllText detects the encoding from a byte order mark and otherwise reads
            // UTF-8. Exceptions propagate to ProcessExtractedFiles, which records them.
            return File.ReadAllText(filePath);
        }
        private List<string> ExtractZipFile(string filePath, string extractPath)
        {
            this.CreateDirectory(extractPath);
            // ZipFile.ExtractToDirectory throws if an entry's target file already exists, such as
            // one left in the folder by an earlier run. For a top-level zip the exception reaches
            // the caller; for a nested zip, ProcessExtractedFiles catches it.
            ZipFile.ExtractToDirectory(filePath, extractPath);
            return ProcessExtractedFiles(extractPath).ToList();
        }
        private List<string> ExtractGzFile(string filePath, string extractPath)
        {
            var contentList = new List<string>();
            string xmlContent = string.Empty;
            var runtimeFilePath = Path.Combine(extractPath, Path.GetFileNameWithoutExtension(filePath));
            using (FileStream fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read))
            using (var decompressionStream = new GZipStream(fileStream, CompressionMode.Decompress))
            using (var memoryStream = new MemoryStream())
            {
                // The whole decompressed stream is buffered in memory and decoded as UTF-8, giving
                // exactly one string per .gz file, which is treated as one compressed file rather
                // than a set of entries.
                decompressionStream.CopyTo(memoryStream);
                xmlContent = Encoding.UTF8.GetString(memoryStream.ToArray());
            }

            contentList.Add(xmlContent);
            return contentList;
        }
        private List<string> ExtractRarFile(string filePath, string extractPath)
        {
            Unrar unrar = new Unrar();
            this.CreateDirectory(extractPath);
            unrar.DestinationPath = extractPath;
            unrar.Open(filePath, Unrar.OpenMode.Extract);
            // The loop runs while ReadHeader reports another entry and extracts each entry into
            // extractPath.
            while (unrar.ReadHeader())
            {
                unrar.ExtractToDirectory(extractPath);
            }
            unrar.Close();
            return ProcessExtractedFiles(extractPath).ToList();
        }
        private List<string> Extract7zFile(string filePath, string extractPath)
        {
            try
            {
                // Only these two install locations are checked; PATH is not searched.
                string sevenZipPath = @"C:\Program Files\7-Zip\7z.exe";
                if (!File.Exists(sevenZipPath))
                {
                    sevenZipPath = @"C:\Program Files (x86)\7-Zip\7z.exe";
                }
                // When neither location exists, the failure is recorded but the method continues,
                // so the start below is still attempted and any exception it raises lands in the
                // catch block.
                if (!File.Exists(sevenZipPath))
                {
                    var response = new MultipleLicenseActivateResponse
                    {
                        FeatureName = Path.GetFileName(sevenZipPath),
                        FeatureVersion = string.Empty,
                        DialogContent = Properties.Resource.SAM_USERMSG_SEVENZIP_EXE_NOT_EXIST,
                    };
                    this.InvalidFileLicenseActivate.Add(response);
                    this.logger.Error("OfflineLicensingDialogViewModel.ActivateOffline", Properties.Resource.SAM_USERMSG_SEVENZIP_EXE_NOT_EXIST, new object[] { "ActivateLicenseOffline" });
                    
                }
                this.CreateDirectory(extractPath);

                using (Process process = Process.Start(new ProcessStartInfo
                {
                    WindowStyle = ProcessWindowStyle.Hidden,
                    FileName = sevenZipPath,
                    Arguments = string.Format("x \"{0}\" -o\"{1}\"", filePath, extractPath),
                    UseShellExecute = false,
                    RedirectStandardOutput = true,
                    RedirectStandardError = true
                }))
                {
                    // Both redirected streams are drained without awaiting, so the child process
                    // cannot stall on a full pipe while WaitForExit blocks. Their text and the
                    // exit code are not inspected.
                    process.StandardOutput.ReadToEndAsync();
                    process.StandardError.ReadToEndAsync();
                    process.WaitForExit();
                }
            }
            catch (Exception ex)
            {
                var response = new MultipleLicenseActivateResponse
                {
                    FeatureName = Path.GetFileName(filePath),
                    FeatureVersion = string.Empty,
                    DialogContent = ex.Message
                };
                this.InvalidFileLicenseActivate.Add(response);
                this.logger.Error("OfflineLicensingDialogViewModel.ActivateOffline", ex.Message, new object[] { "ActivateLicenseOffline" });
            }
            // This runs even after a failure, so whatever 7-Zip managed to write is still read.
            return ProcessExtractedFiles(extractPath).ToList();
        }
        private IEnumerable<string> ProcessExtractedFiles(string directoryPath)
        {
            var files = new List<string>();
            // The search is recursive, so license files in subfolders at any depth are included.
            foreach (var file in Directory.EnumerateFiles(directoryPath, "*.*", SearchOption.AllDirectories))
            {
                try
                {
                    var extension = Path.GetExtension(file);
                    // This comparison is case-sensitive, as is the ValidExtensions lookup below,
                    // so 'LICENSE.TXT' or 'inner.ZIP' falls through to the unsupported branch.
                    if (extension == ".txt")
                    {
                        files.Add(ReadLicenseFile(file));
                    }
                    else if (ValidExtensions.Contains(extension))
                    {
                        filecontentList.AddRange(files);
                        // The recursive call adds the nested archive's texts straight into
                        // filecontentList; its return value is not used.
                        ExtractAndListFiles(file, true);
                    }
                    else if (!ValidExtensions.Contains(extension))
                    {
                        var response = new MultipleLicenseActivateResponse
                        {
                            FeatureName = Path.GetFileName(file),
                            FeatureVersion = string.Empty,
                            DialogContent = string.Format(Properties.Resource.SAM_ValidationMsgInvalidActivationFileExtension, extension),
                        };
                        this.InvalidFileLicenseActivate.Add(response);
                        this.logger.Error("OfflineLicensingDialogViewModel.ActivateOffline", string.Format(Properties.Resource.SAM_ValidationMsgInvalidActivationFileExtension, extension), new object[] { "ActivateLicenseOffline" });
                    }
                }
                catch (Exception ex)
                {
                    // A failure on one file is recorded under that file's name, and the loop moves
                    // on to the next file.
                    var response = new MultipleLicenseActivateResponse
                    {
                        FeatureName = Path.GetFileName(file),
                        FeatureVersion = string.Empty,
                        DialogContent = ex.Message,
                    };
                    this.InvalidFileLicenseActivate.Add(response);
                    this.logger.Error("OfflineLicensingDialogViewModel.ActivateOffline", ex.Message, new object[] { "ActivateLicenseOffline" });
                }
            }
            // Returns only the .txt text found in this folder; the extractor that called this
            // method appends it to filecontentList.
            return files;
        }
        private void CreateDirectory(string directoryPath)
        {
            // Directory.CreateDirectory also creates any missing parent folders.
            if (!Directory.Exists(directoryPath))
            {
                Directory.CreateDirectory(directoryPath);
            }
        }
    }
}
