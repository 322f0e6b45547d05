namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// Specifies whether the <see cref="Entry"/> is a <see cref="FileEntry"/> or <see cref="DirectoryEntry"/>.
    /// </summary>
    public enum EntryType : byte
    {
        /// <summary>
        /// Backed by a byte, so File is 0 and Directory is 1.
        /// </summary>
        File,
        Directory
    }
}
