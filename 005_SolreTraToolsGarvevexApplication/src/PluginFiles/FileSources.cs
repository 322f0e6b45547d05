using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Plugins.Files;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.PluginFiles
{
    /// <summary>
    /// This file provides the interfacing between SolreTra.Tools.Plugins
    /// and SolreTra.Tools.Packaging.Bundles.Bundle
    /// </summary>
    public class FileSources : IFileSource
    {
        private Directory Directory { get; set; }

        /// <summary>
        /// Constructor of <see cref="FileSources"/> class
        /// </summary>
        /// <param name="featureDirectory"></param>
        public FileSources(DirectoryEntry<ReadableFileEntry> featureDirectory)
        {
            // The root wrapper is built once here and the same instance is returned by every Root
            // read.
            Directory = new Directory(featureDirectory);
        }

        /// <summary>
        /// Gets the root <see cref="IDirectory"/> of the feature bundle.
        /// </summary>
        /// <returns>
        /// Returns the root <see cref="IDirectory"/> of the feature bundle.
        /// </returns>
        public IDirectory Root => Directory;
    }
}
