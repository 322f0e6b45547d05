using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Plugins.Files;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.PluginFiles
{
    /// <summary>
    /// This class defines the bundle files as defined by the Bundles package.
    /// </summary>
    public class Directory : IDirectory
    {
        /// <summary>
        /// The wrapped bundle entry; the wrappers below are created anew on every enumeration.
        /// </summary>
        DirectoryEntry<ReadableFileEntry> directory;

        /// <summary>
        /// Constructor of <see cref="Directory"/>
        /// </summary>
        /// <param name="directory"></param>
        public Directory(DirectoryEntry<ReadableFileEntry> directory)
        {
            this.directory = directory;
        }

        /// <summary>
        /// Gets a list of directories
        /// </summary>
        public IEnumerable<IDirectory> Directories
        {
            get
            {
                // Lazy: each pass over Directories builds new Directory wrappers for the
                // subdirectories.
                foreach (var directory in this.directory.Subdirectories)
                {
                    yield return new Directory(directory);
                }
            }
        }

        /// <summary>
        /// Gets a list of files
        /// </summary>
        public IEnumerable<IFile> Files
        {
            get
            {
                foreach (var file in this.directory.Files)
                {
                    // Files are wrapped only as enumeration reaches them; nothing is opened until
                    // Open is called.
                    yield return new File(file);
                }
            }
        }

        /// <summary>
        /// Gets the name of the directory
        /// </summary>
        public string Name => directory.Name;
    }
}
