/*
 * Hands out SecureUserInterface instances through a single shared factory. Instance returns the
 * static field, which is initialised before the first access.
 */
using SolreTra.GarvevexIII.WebServices.Interfaces;

namespace SolreTra.GarvevexIII.Security
{
    public class SecureUserInterfaceFactory : ISecureUserInterfaceFactory
    {
        public static SecureUserInterfaceFactory Instance => factory;

        public SecureUserInterface Create()
        {
            return new SecureUserInterface();
        }

        /// <summary>
        /// Passes the host name straight to the constructor, which applies it through the Hostname
        /// setter.
        /// </summary>
        public SecureUserInterface Create(string hostName)
        {
            return new SecureUserInterface(hostName);
        }

        static SecureUserInterfaceFactory factory = new SecureUserInterfaceFactory();
};
}
