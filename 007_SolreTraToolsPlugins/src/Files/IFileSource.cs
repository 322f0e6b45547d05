namespace SolreTra.Tools.Plugins.Files
{
    /// <summary>
    /// Represents file system
    /// </summary>
    public interface IFileSource
    {
        /// <summary>
        /// Root file system directory
        /// </summary>
        IDirectory Root { get; }
    }
}
