using System;
using SolreTra.GarvevexIII.Communication;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.EventManagement;
using SolreTra.GarvevexIII.EventManagement.EventRouting;
using SolreTra.GarvevexIII.WebReferences;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// This is security class for web event forwarding services.
    /// Since these service will be receiving Garvevex security header
    /// it will need to create encrypted header here.
    /// 
    /// This class wraps the EventStorageProxy web reference.
    /// To do this class first inherits from SecureWebServiceProtocol to add
    /// Garvevex security SoapHeader46 and then creates an instance of EventStorageProxy
    /// and forwards the calls to it.
    /// </summary>
    public sealed class SecureEventStorageProxy : SecureWebServiceProtocol, IDisposable
    {
        /// <summary>
        /// Typed view of proxyClass, set in the hostname constructor that the dial-up constructor
        /// also runs first.
        /// </summary>
        private readonly EventStorageProxy eventStorage;
        private readonly IAdsConnectionInfo adsConnectionInfo;
        /// <summary>
        /// Starts true, so a proxy that does not forward over dial-up counts as connected. Only a
        /// failed dial in the constructor sets it false.
        /// </summary>
        private bool bIsConnected = true;
        /// <summary>
        /// Stays null unless a dial attempt fills it through Connect's out parameter.
        /// </summary>
        private AuditStrings? connectErrorDescription;

        /// <summary>
        /// Default constructor
        /// This constructor defaults all arguments to the default values implied in the STL file of the
        /// web service
        /// </summary>
        public SecureEventStorageProxy()
            : this(String.Empty)
        { }

        /// <summary>
        /// Constructor
        /// Garvevex SoapHeader46 is added with the user's security information when connecting to different host
        /// </summary>
        /// <param name="hostName">host name of the web server a user is trying to connect to</param>
        public SecureEventStorageProxy(string hostName)
            : base(new EventStorageProxy())
        {
            this.eventStorage = (EventStorageProxy)proxyClass;
            
            this.Hostname = hostName;
        }

        /// <summary>
        /// Constructor
        /// Garvevex SoapHeader46 is added with the user's security information when connecting to different host
        /// </summary>
        /// <param name="hostName">host name of the web server a user is trying to connect to</param>
        /// <param name="adsConnectionInfo">an ADS connection object for the current callout</param>
        public SecureEventStorageProxy(string hostName, IAdsConnectionInfo adsConnectionInfo)
            : this(hostName)
        {
            this.adsConnectionInfo = adsConnectionInfo;

            connectErrorDescription = null;
            // A null connection info means no dial is made, and the proxy behaves as the
            // hostname-only constructor.
            if (this.adsConnectionInfo != null && this.adsConnectionInfo.WillForwardOverDial)
            {
                // Dialling happens in the constructor. A false return is kept in bIsConnected, and
                // the reason goes to ConnectErrorDescription instead of being thrown.
                bIsConnected = AdsDialupConnection.Connect(this.adsConnectionInfo, out connectErrorDescription);
            }
        }

        /// <summary>
        /// Dispose method that determines if a dial-up connection is in progress and hangs up
        /// </summary>
        public override void Dispose()
        {
            // This is the same test the constructor used before dialling, so HangUp runs whenever
            // dial-up forwarding was requested. It runs before the base class disposes the proxy.
            if (this.adsConnectionInfo != null && this.adsConnectionInfo.WillForwardOverDial)
            {
                AdsDialupConnection.HangUp();
            }
            base.Dispose();
        }

        /// <summary>
        /// Determines if the callout is being forwarded via dial-up
        /// </summary>
        public bool IsDialUp
        {
            get
            {
                return (this.adsConnectionInfo != null && this.adsConnectionInfo.WillForwardOverDial);
            }
        }

        /// <summary>
        /// Determines if we are connected and ready to send the callout
        /// </summary>
        public bool IsConnected
        {
            get
            {
                return bIsConnected;
            }
        }

        /// <summary>
        /// The error message that describes why the connection failed.
        /// If no failure occurred, this will be null.
        /// </summary>
        public AuditStrings? ConnectErrorDescription
        {
            get
            {
                return connectErrorDescription;
            }
        }

        /// <summary>
        /// Event forwarding method to be invoked on the remote machine.
        /// </summary>
        /// <param name="reference">FQR of an object</param>
        /// <param name="fmsEvent">Event that needs to be forwarded</param>
        public void StoreEvent(string reference, FmsEvent fmsEvent)
        {
            // When a dial was needed and failed, the event is dropped with no header and no remote
            // call. Callers that care must check IsConnected themselves.
            if (IsDialUp && !IsConnected)
            {
                return;
            }
            AddSoapHeader();

            eventStorage.StoreEvent(reference, fmsEvent);
        }
    }
}
