using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Plugins.Files;
using System.IO;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.PluginFiles
{
    /// <summary>
    /// This class contains an <see cref="IFile"/> and the packaging library.
    /// </summary>
    public class File : IFile
    {
        /// <summary>
        /// The wrapped file entry
        /// </summary>
        ReadableFileEntry fileEntry;

        /// <summary>
        /// Constructor of <see cref="File"/>
        /// </summary>
        /// <param name="file"></param>
        public File(ReadableFileEntry file)
        {
            // Only the entry is kept; opening the file is deferred to Open.
            fileEntry = file;
        }

        /// <summary>
        /// Gets the name of the file
        /// </summary>
        public string Name => fileEntry.Name;

        /// <summary>
        /// This method call the packing library to open the requested file.
        /// </summary>
        /// <returns>A stream object containing the file.</returns>
        public Stream Open() => fileEntry.OpenFile();
    }
}
