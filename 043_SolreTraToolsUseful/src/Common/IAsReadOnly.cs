/*
 * T is declared out, so IAsReadOnly<Derived> converts to IAsReadOnly<Base>.
 */
namespace SolreTra.Tools.Useful.Common
{
    public interface IAsReadOnly<out T>
    {
        T AsReadOnly();
    }
}
