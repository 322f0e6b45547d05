using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// A directory entry holding files and subdirectories in the order they were added.
    /// </summary>
    public class DirectoryEntry<FileEntryT> : Entry where FileEntryT : FileEntry<FileEntryT>
    {
        private readonly List<Entry> entries = new List<Entry>();

        /// <summary>
        /// The root directory, which has no name.
        /// </summary>
        public DirectoryEntry() : this(string.Empty)
        {
        }

        public DirectoryEntry(string name) : base(name)
        {
        }

        public override bool IsFile => false;

        /// <summary>
        /// Gets the entry with the given name (compared ordinally), or null when there is none.
        /// </summary>
        public Entry this[string name] => entries.FirstOrDefault(entry => entry.Name == name);

        public IEnumerable<DirectoryEntry<FileEntryT>> Subdirectories => entries.OfType<DirectoryEntry<FileEntryT>>();

        public IEnumerable<FileEntryT> Files => entries.OfType<FileEntryT>();

        public void Add(Entry entry)
        {
            entries.Add(entry);
        }
    }
}
