/*
 * Looks up message templates by key for Failure and Suggestion text.
 */
namespace SolreTra.Tools.Validations
{
    public interface IValidationsStringSource
    {
         bool Contains(string key);
         string Get(string key);
    }
}
