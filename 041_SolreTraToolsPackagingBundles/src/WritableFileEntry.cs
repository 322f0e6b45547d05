/*
 * A file entry whose content comes from a stream factory, either a caller's delegate or one
 * opening a file path read-only with shared reading.
 */
using System;
using System.IO;

namespace SolreTra.Tools.Packaging.Bundles
{
    public class WritableFileEntry : FileEntry<WritableFileEntry>
    {
        private Func<Stream> Source {get;}

        public WritableFileEntry(string name, string filepath) : this(name, () => { return new FileStream(filepath, FileMode.Open, FileAccess.Read, FileShare.Read); })
        {

        }

        public WritableFileEntry(string name, Func<Stream> source) : base(name)
        {
            Source = source;
        }

        public override bool IsFile
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Each call invokes the factory again, so a file path is reopened every time.
        /// </summary>
        public Stream OpenRead()
        {
            return Source();
        }
    }
}
