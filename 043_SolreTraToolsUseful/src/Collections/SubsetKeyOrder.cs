namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Sets the entry order of an ordered Subset result.
    /// </summary>
    public enum SubsetKeyOrder
    {
        SourceCollectionOrder,
        RequestedOrder,

        // Other names the callers use for the source order.
        SuperSet = SourceCollectionOrder,
        Retain = SourceCollectionOrder,
        KeepExtrasInOrder = SourceCollectionOrder
    }
}
