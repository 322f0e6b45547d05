using System.Collections.Generic;
using Evvedor.Ui.Model;

namespace Evvedor.Ui.Services
{
    /// <summary>
    /// Represents an instance to extract an archive.
    /// </summary>
    public interface IArchiveExtractor
    {
        /// <summary>
        /// Gets a collection of valid file extension.
        /// </summary>
        IList<string> ValidExtensions { get; }

        /// <summary>
        /// Gets or sets a collection of invalid .lic file to license activate or expand license.
        /// </summary>
        IList<MultipleLicenseActivateResponse> InvalidFileLicenseActivate { get; set; }

        /// <summary>
        /// Extract the archive file and list the files.
        /// </summary>
        /// <param name="archivePath">Path of the archive file.</param>
        /// <param name="isNestedArchive">Determines if the archive is a nested archive.</param>
        /// <returns><see cref="IEnumerable{T}"/>Collection of files.</returns>
        IEnumerable<string> ExtractAndListFiles(string archivePath, bool isNestedArchive = false);

        /// <summary>
        /// Reads the license content string.
        /// </summary>
        /// <param name="filePath">License file path.</param>
        /// <returns>Returns license content string.</returns>
        string ReadLicenseFile(string filePath);
    }
}
