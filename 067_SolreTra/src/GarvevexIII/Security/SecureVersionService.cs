/*
 * Wraps a VersionServicesProxy so the version list and device details can be fetched synchronously
 * or through Begin/End pairs. Each constructor sets Hostname after the base has stored the proxy,
 * so the proxy URL gets the given host. The port constructor then sets Port, which rewrites the
 * URL port and refreshes the connection cache entry. Only the version calls stamp a LoginResult
 * through AddSoapHeader. The device-details calls forward directly.
 */
using System;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using SolreTra.Garvevex.Logging;


namespace SolreTra.GarvevexIII.Security
{
    public class SecureVersionService : SecureWebServiceProtocol , IAsyncVersionService
    {
        public SecureVersionService( String hostName )
            : base(new VersionServicesProxy(hostName))
        {
            Hostname = hostName;
        }

        /// <summary>
        /// A call with only a host name binds to the one-argument constructor, not this one. C#
        /// prefers the candidate that needs no default-filled parameters.
        /// </summary>
        public SecureVersionService(String hostName, bool isSctUrl = false)
            : base(new VersionServicesProxy(hostName, isSctUrl))
        {
            Hostname = hostName;
        }

        public SecureVersionService( String hostName, int port )
            : base( new VersionServicesProxy( hostName ) )
        {
            Hostname = hostName;
            Port = port;
        }

        /// <summary>
        /// Casts the stored proxy back to its concrete type. It is valid because every constructor
        /// passes a VersionServicesProxy to the base.
        /// </summary>
        private VersionServicesProxy Commands
        {
            get { return (VersionServicesProxy)proxyClass; }
        }

        public IAsyncResult BeginGetVersions( string reference, AsyncCallback userCallback,
                                                      object userState )
        {
            AddSoapHeader();
            return Commands.BeginGetVersions( reference, userCallback, userState );
        }

        public VersionList EndGetVersions( IAsyncResult userContext )
        {
            return Commands.EndGetVersions( userContext );
        }

        public VersionList GetVersions( string reference )
        {
            AddSoapHeader();
            return Commands.GetVersions( reference );
        }

        /// <summary>
        /// No AddSoapHeader call here, so the request carries whatever LoginResult the proxy
        /// already holds, possibly none.
        /// </summary>
        public IAsyncResult BeginGetDeviceDetails(String reference, AsyncCallback userCallback,
                                            Object userState)
        {
            return Commands.BeginGetDeviceDetails(reference, userCallback, userState);
        }

        public DeviceDetails EndGetDeviceDetails(IAsyncResult userContext)
        {
            return Commands.EndGetDeviceDetails(userContext);
        }

        public DeviceDetails GetDeviceDetails(String reference)
        {
            return Commands.GetDeviceDetails(reference);
        }
    }
}
