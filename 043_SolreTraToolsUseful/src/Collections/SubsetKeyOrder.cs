namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Sets the entry order of an ordered Subset result.
    /// </summary>
    public enum SubsetKeyOrder
    {
        SourceCollectionOrder,
        RequestedOrder
    }
}
