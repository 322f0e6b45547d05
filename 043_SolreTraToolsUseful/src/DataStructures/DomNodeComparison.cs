/*
 * Namespace comparison modes; EffectiveNamespaces equals zero, so it is the default.
 */
namespace SolreTra.Tools.Useful.DataStructures
{
    public enum DomNodeComparison
    {
        EffectiveNamespaces,
        ExactNamespaces
    }
}
