/*
 * Pairs a readable package file entry with the build string it belongs to. The name and the stream
 * both come from the underlying entry each time they are requested.
 */
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Useful.Extensions;
using System.IO;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public class Image
    {
        #region -- FIELDS --
        private ReadableFileEntry file;
        #endregion
        #region -- PROPERTIES --
        public string Build { get; private set; }
        public string Name { get { return file.Name; } }
        #endregion
        #region -- CONSTRUCTORS --
        internal Image(ReadableFileEntry file, string build)
        {
            this.file = file;
            Build = build;
        }
        #endregion
        #region -- BEHAVIORS --
        /// <summary>
        /// Each call opens a new stream from the entry, and the caller must dispose it.
        /// </summary>
        public Stream OpenFile()
        {
            return file.OpenFile();
        }
        #endregion
        #region -- OVERRIDES --
        public override string ToString()
        {
            // Uses invariant formatting, so a file "app.bin" in build "42" shows as "app.bin @
            // 42".
            return "{0} @ {1}".FormatInvariant(Name, Build);
        }
        #endregion
    }
}
