/*
 * Value-based hash contract that every IValueEquatable inherits, pairing hashing with ValueEquals.
 */
namespace SolreTra.Tools.Useful.Common
{
    public interface IValueHashable
    {
        int GetValueHashCode();
    }
}
