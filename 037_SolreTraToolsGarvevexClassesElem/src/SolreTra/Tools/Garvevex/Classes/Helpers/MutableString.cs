/*
 * A reference holder for a string whose Value can be reassigned in place.
 */
namespace SolreTra.Tools.Garvevex.Classes.Helpers
{
    public class MutableString
    {
        public string Value { get; set; }
    }
}
