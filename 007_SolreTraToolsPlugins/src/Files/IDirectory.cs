using System.Collections.Generic;

namespace SolreTra.Tools.Plugins.Files
{
    /// <summary>
    /// Represents file system directory
    /// </summary>
    public interface IDirectory
    {
        /// <summary>
        /// Files in the directory
        /// </summary>
        IEnumerable<IFile> Files { get; }

        /// <summary>
        /// Additional directories in the directory
        /// </summary>
        IEnumerable<IDirectory> Directories { get; }

        /// <summary>
        /// Name of the directory
        /// </summary>
        string Name { get; }
    }
}
