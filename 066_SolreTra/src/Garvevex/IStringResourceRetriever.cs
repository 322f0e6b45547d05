/*
 * Looks up a named string for a given culture.
 */
using System.Globalization;

namespace SolreTra.Garvevex
{
    public interface IStringResourceRetriever
    {
        string GetString(string name, CultureInfo culture);
    }
}
