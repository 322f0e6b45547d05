using SolreTra.Garvevex;
using SolreTra.GarvevexIII.WebReferences;
using DownloadService = SolreTra.GarvevexIII.WebReferences.DownloadService;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// This is a security wrapper class for the download web service.
    /// It adds the security SoapHeader to each call before forwarding it to the web reference.
    /// </summary>
    public sealed class SecureDownloadService : SecureWebServiceProtocol
    {
        /// <summary>
        /// Typed view of proxyClass, assigned once in the three-argument constructor that the other
        /// constructors chain into.
        /// </summary>
        private readonly SolreTra.GarvevexIII.WebReferences.DownloadService downloadService;

        /// <summary>
        /// Default constructor
        /// This constructor defaults all arguments to the default values implied in the WSDL file of the
        /// web service
        /// </summary>
        public SecureDownloadService()
            : this(string.Empty, UrlSettings.Instance.SiteDirectorPort)
        { }

        /// <summary>
        /// Constructor
        /// Used to create a new downloadService webservice C# object representing the .NET class
        /// associated with the Web Service
        /// </summary>
        /// <param name="targetHost">host name of the web server a user is trying to connect to</param>
        /// <param name="targetPort">port on the web server used for the communication protocol</param>
        /// <param name="isSctUrl">flag to indicate whether the connection is for an SCT web service</param>
        public SecureDownloadService(string targetHost, int targetPort, bool isSctUrl)
            : base(new DownloadService())
        {
            // Host, port and SCT flag are stored through the base class properties rather than on
            // the generated proxy.
            this.Hostname = targetHost;
            this.Port = targetPort;
            this.IsSctUrl = isSctUrl;

            // The cast always succeeds because the base constructor was handed a new
            // DownloadService.
            downloadService = (DownloadService)this.proxyClass;
        }

        /// <summary>
        /// Constructor
        /// Used to create a new downloadService webservice C# object representing the .NET class
        /// associated with the Web Service
        /// </summary>
        /// <param name="targetHost">host name of the web server a user is trying to connect to</param>
        /// <param name="targetPort">port on the web server used for the communication protocol</param>
        public SecureDownloadService(string targetHost, int targetPort)
            : this(targetHost, targetPort, false)
        {
        }

        /// <summary>
        /// Invokes the service on the remote machine to start the download
        /// </summary>
        public void InitiateDownload(string reference, string transferData)
        {
            // The header is attached before every forwarded call. A call made straight on
            // downloadService goes out without it.
            AddSoapHeader();

            downloadService.InitiateDownload(reference, transferData);
        }

        /// <summary>
        /// Gets the MAC address from the remote device
        /// </summary>
        public string GetMacAddress(string reference, string hostNameOrIp)
        {
            AddSoapHeader();

            return downloadService.GetMacAddress(reference, hostNameOrIp);
        }
    }
}
