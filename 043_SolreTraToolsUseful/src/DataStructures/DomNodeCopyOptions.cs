/*
 * Copy choices for DOM nodes; PreserveNamespaces equals zero, so it is the default.
 */
namespace SolreTra.Tools.Useful.DataStructures
{
    public enum DomNodeCopyOptions
    {
        PreserveNamespaces,
        PreserveInheritance
    }
}
