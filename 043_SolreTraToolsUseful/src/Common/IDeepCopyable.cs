/*
 * Declared out, so IDeepCopyable<Derived> converts to IDeepCopyable<Base> as well.
 */
namespace SolreTra.Tools.Useful.Common
{
    public interface IDeepCopyable<out T>
    {
        T DeepCopy();
    }
}
