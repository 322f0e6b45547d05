namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// A file entry; <typeparamref name="FileEntryT"/> is the concrete kind (one being read or one being written).
    /// </summary>
    public abstract class FileEntry<FileEntryT> : Entry where FileEntryT : FileEntry<FileEntryT>
    {
        protected FileEntry(string name) : base(name)
        {
        }
    }
}
