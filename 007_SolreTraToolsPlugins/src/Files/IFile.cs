using System.IO;

namespace SolreTra.Tools.Plugins.Files
{
    /// <summary>
    /// Represents file in file system
    /// </summary>
    public interface IFile
    {
        /// <summary>
        /// Name of the file
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Opens file
        /// </summary>
        /// <returns>Stream to access file</returns>
        Stream Open();
    }
}
