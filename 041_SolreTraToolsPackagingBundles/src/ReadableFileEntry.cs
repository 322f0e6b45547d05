using System.IO;

namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// A file of a bundle being read.
    /// </summary>
    public class ReadableFileEntry : FileEntry<ReadableFileEntry>
    {
        internal ReadableFileEntry(string name, BundleReader reader, Window window, byte[] hash) : base(name)
        {
            Reader = reader;
            Window = window;
            Hash = hash;
        }

        private BundleReader Reader { get; }

        internal Window Window { get; }

        /// <summary>
        /// The SHA-256 hash of the stored (compressed) bytes, as the table of contents gives it.
        /// </summary>
        internal byte[] Hash { get; }

        public override bool IsFile => true;

        /// <summary>
        /// The decompressed size, where the table of contents tells it (stored files); otherwise null.
        /// </summary>
        public long? UncompressedSize => Window.Compression == CompressionMethod.None ? Window.Length : (long?)null;

        /// <summary>
        /// Opens the file's decompressed contents. While verification is enabled, the bundle's signature and the
        /// file's hash are checked first.
        /// </summary>
        public Stream OpenFile()
        {
            return Reader.OpenFile(this);
        }
    }
}
