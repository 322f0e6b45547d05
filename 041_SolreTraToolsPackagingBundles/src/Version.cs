using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// This is the version of the bundle file format, not the file format of the individual files within it.
    /// </summary>
    public class Version
    {
        /// <summary>
        /// The file format of the bundle.
        /// </summary>
        private static readonly List<byte> fileFormat = new List<byte> { 1, 0, 0, 0 };

        /// <summary>
        /// Gets a read-only collection of bytes corresponding to the bundle version.
        /// </summary>
        public static IReadOnlyCollection<byte> FileFormat
        {
            get
            {
                // Wraps the shared list so callers see the format bytes but cannot alter them for
                // every other reader.
                return fileFormat.AsReadOnly();
            }
        }
    }
}
