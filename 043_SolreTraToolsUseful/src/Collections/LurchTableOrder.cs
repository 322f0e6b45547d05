/*
 * Ordering modes; None equals zero, so it is the default value.
 */
namespace SolreTra.Tools.Useful.Collections
{
    public enum LurchTableOrder
    {
        None,
        Insertion,
        Modified,
        Access
    }
}
