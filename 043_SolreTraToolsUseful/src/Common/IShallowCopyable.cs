/*
 * Covariant Copy contract; the read-only collection interfaces here return mutable types.
 */
namespace SolreTra.Tools.Useful.Common
{
    public interface IShallowCopyable<out T>
    {
        T Copy();
    }
}
