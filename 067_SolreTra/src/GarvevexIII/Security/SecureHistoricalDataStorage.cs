using System;
using SolreTra.GarvevexIII.Communication;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.EventManagement.EventRouting;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// This is a security wrapper class for historical data storage services.
    /// Essentially this class inherits from SecureWebServiceProtocol and encapsulates
    /// a web reference to a storage instance.
    /// SecureWebServiceProtocol appends the Garvevex SoapHeader46 
    /// which is necessary for a secure web services call. 
    /// </summary>
    public sealed class SecureHistoricalDataStorage : SecureWebServiceProtocol
    {
        private readonly Storage storage;
        private readonly IAdsConnectionInfo adsConnectionInfo;
        /// <summary>
        /// Starts true. Only a failed dial in the IAdsConnectionInfo constructor sets it false.
        /// </summary>
        private bool bIsConnected = true;
        private AuditStrings? connectErrorDescription;

        /// <summary>
        /// Default constructor
        /// This constructor defaults all arguments to the default values implied in the STL file of the
        /// web service
        /// </summary>
        public SecureHistoricalDataStorage()
            : base(new Storage())
        {
            // The default constructor sets no host.
            this.storage = (Storage)proxyClass;
        }

        /// <summary>
        /// Constructor
        /// Garvevex SoapHeader46 is added with the user's security information when connecting to different host
        /// </summary>
        /// <param name="hostname">host name of the web server a user is trying to connect to</param>
        public SecureHistoricalDataStorage(string hostname)
            : base(new Storage())
        {
            this.storage = (Storage)proxyClass;
            this.Hostname = hostname;
        }

        /// <summary>
        /// Constructor
        /// Garvevex SoapHeader46 is added with the user's security information when connecting to different host
        /// </summary>
        /// <param name="adsConnectionInfo">an ADS connection object for the current callout</param>
        public SecureHistoricalDataStorage(IAdsConnectionInfo adsConnectionInfo)
            : this()
        {
            // This constructor chains to the parameterless one, so no hostname is set here.
            this.adsConnectionInfo = adsConnectionInfo;

            connectErrorDescription = null;
            if (this.adsConnectionInfo != null && this.adsConnectionInfo.WillForwardOverDial)
            {
                // A false return is recorded rather than thrown, and the reason is kept in
                // connectErrorDescription.
                bIsConnected = AdsDialupConnection.Connect(this.adsConnectionInfo, out connectErrorDescription);
            }
        }

        /// <summary>
        /// Dispose method that determines if a dial-up connection is in progress and hangs up
        /// </summary>
        public override void Dispose()
        {
            // This repeats the constructor's dial test, so HangUp runs whenever dial-up forwarding
            // was requested. It runs before the base dispose.
            if (this.adsConnectionInfo != null && this.adsConnectionInfo.WillForwardOverDial)
            {
                AdsDialupConnection.HangUp();
            }
            base.Dispose();
        }

        /// <summary>
        /// Determines if we are connected and ready to store samples
        /// </summary>
        public bool IsConnected
        {
            get { return bIsConnected; }
        }

        /// <summary>
        /// The error message that describes why the dial-up connection failed.
        /// If no failure occurred, this will be null.
        /// </summary>
        public AuditStrings? ConnectErrorDescription
        {
            get { return connectErrorDescription; }
        }
   
        /// <summary>
        /// Instantiates the network call to the remote system to invoke the webmethod
        /// that is named StoreSamples on the other machine.
        /// </summary>
        /// <param name="reference">Garvevex universal reference</param>
        /// <param name="storageRequest">new samples to store</param>
        /// <returns></returns>
        public string StoreSamples(string reference, storeSamplesRequest storageRequest)
        {
            // A failed dial returns String.Empty without any remote call. IsConnected and
            // ConnectErrorDescription tell the caller that the call was skipped and why.
            if (adsConnectionInfo != null && adsConnectionInfo.WillForwardOverDial && !bIsConnected)
            {
                return String.Empty;
            }
            AddSoapHeader();

            return storage.StoreSamples(reference, storageRequest);
        }
    }
}
