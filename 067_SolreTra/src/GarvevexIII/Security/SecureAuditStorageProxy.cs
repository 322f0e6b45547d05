using System;
using System.Net.Sockets;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.Garvevex;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.EventManagement.EventRouting;
using SolreTra.GarvevexIII.Communication;
namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Audit Storage Proxy will handle the connecting of audit to a given server on a remote connection.
    /// The latest security features will handle each connection created for a higher secure communication.
    /// </summary>
    public sealed class SecureAuditStorageProxy : SecureWebServiceProtocol, IDisposable, WebServices.Interfaces.IAuditStorageInterface
    {
        readonly WebReferences.AuditStorageProxy auditStorage;
        /// <summary>
        /// Starts true, so instances without dial-up count as connected. Only the dial-up
        /// constructor can set it false.
        /// </summary>
        readonly bool bIsConnected = true;        
        readonly SolreTra.GarvevexIII.EventManagement.EventRouting.IAdsConnectionInfo adsConnectionInfo;
        /// <summary>
        /// Stays null unless a dial-up connect reports an error through it.
        /// </summary>
        AuditStrings? connectErrorDescription;

        /// <summary>
        /// Constructor for the SecureAuditStorageProxy.
        /// Initializes the wrapper and authenticates the user.
        /// </summary>
        public SecureAuditStorageProxy()
            : this(String.Empty)
        {
        } 

        /// <summary>
        /// Constructor for the SecureAuditStorageProxy.
        /// Initializes the wrapper and authenticates the user.
        /// </summary>
        /// <param name="hostName">Host name or IP address.</param>
        public SecureAuditStorageProxy(string hostName)
            : base(new WebReferences.AuditStorageProxy())
        {
            auditStorage = (WebReferences.AuditStorageProxy) proxyClass;
            Hostname = hostName;
        }

        /// <summary>
        /// Chains to the host constructor first, so the proxy and host are in place before any
        /// dialing.
        /// </summary>
        public SecureAuditStorageProxy(string hostName, IAdsConnectionInfo adsConnectionInfo)
            : this(hostName)
        {
            this.adsConnectionInfo = adsConnectionInfo;
            connectErrorDescription = null;
            if (adsConnectionInfo != null && adsConnectionInfo.WillForwardOverDial)
            {
                // Dials during construction. A failed connect does not throw: it leaves
                // bIsConnected false and the reason in connectErrorDescription.
                bIsConnected = AdsDialupConnection.Connect(adsConnectionInfo, out connectErrorDescription);
            }
        }

        #region Handle Dialup Connection.
        /// <summary>
        /// Dispose of dialup connection.
        /// </summary>
        public override void Dispose()
        {
            // Hangs up whenever dial-up forwarding applies, even if Connect failed. The base
            // Dispose runs afterwards.
            if (adsConnectionInfo != null && adsConnectionInfo.WillForwardOverDial)
            {
                AdsDialupConnection.HangUp();
            }
            base.Dispose();            
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Gets a value indicating whether this instance is dial up.
        /// </summary>
        /// <value><c>true</c> if this instance is dial up; otherwise, <c>false</c>.</value>
        public bool IsDialUp
        {
            get {  return (adsConnectionInfo != null && adsConnectionInfo.WillForwardOverDial); }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is connected.
        /// </summary>
        /// <value><c>true</c> if this instance is connected; otherwise, <c>false</c>.</value>
        public bool IsConnected
        {
            get { return bIsConnected; }
        }

        /// <summary>
        /// Gets what the actual error description was. If valid can be used elsewhere like AddUserAudit call
        /// </summary>
        public AuditStrings? ConnectErrorDescription
        {
            get { return connectErrorDescription; }
        }
        #endregion

        #region Communication Functions

        /// <summary>
        /// Stores the audit.
        /// </summary>
        /// <param name="auditMsg">The audit MSG.</param>
        /// <returns></returns>
        public bool StoreAudit(String reference, AuditMsg auditMsg)
        {
            // When dial-up was required but did not connect, this returns false without adding
            // headers or sending. Instances without dial-up always pass this check, because
            // bIsConnected stays true.
            if (adsConnectionInfo != null && adsConnectionInfo.WillForwardOverDial && !bIsConnected)
            {
                return false;
            }

            AddSoapHeader();
            return auditStorage.StoreAudit(reference,auditMsg);
        }
        #endregion
        
    }
}
