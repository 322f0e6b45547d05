/*
 * Reports through one read-only flag whether verification is enabled.
 */
namespace SolreTra.Tools.Packaging.Bundles
{
    public interface ISecurityEnablementSource
    {
        bool VerificationEnabled { get; }
    }
}
