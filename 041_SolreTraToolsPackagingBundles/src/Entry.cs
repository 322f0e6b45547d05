namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// A named entry of a bundle's table of contents: a file or a directory.
    /// </summary>
    public abstract class Entry
    {
        protected Entry(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public abstract bool IsFile { get; }
    }
}
