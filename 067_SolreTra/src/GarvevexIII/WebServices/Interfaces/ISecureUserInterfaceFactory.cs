/*
 * Builds SecureUserInterface instances, either with no arguments or for a given host name.
 */
using SolreTra.GarvevexIII.Security;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface ISecureUserInterfaceFactory
    {
        SecureUserInterface Create();

        SecureUserInterface Create(string hostName);
    }
}
