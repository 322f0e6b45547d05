using System;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// This is a security wrapper class for Logic Connection Tool Service.
    /// Essentially this class inherits from SecureWebServiceProtocol and encapsulates
    /// a web reference to a LogicConnectionToolServiceProxy instance.
    /// SecureWebServiceProtocol appends the Garvevex SoapHeader46 
    /// which is necessary for a secure web services call. 
    /// </summary>
    public class SecureLogicConnectionToolServiceProxy : SecureWebServiceProtocol, ILogicConnectionTool
    {
        /// <summary>
        /// Not readonly because Open and Close replace it and clear it.
        /// </summary>
        private LogicConnectionToolServiceProxy lct;

        /// <summary>
        /// Default constructor
        /// This constructor defaults all arguments to the default values implied in the STL file of the
        /// web service
        /// </summary>
        public SecureLogicConnectionToolServiceProxy()
            : this(String.Empty)
        { }

        /// <summary>
        /// Constructor
        /// Garvevex SoapHeader46 is added with the user's security information when connecting to different host
        /// </summary>
        /// <param name="hostName">host name of the web server a user is trying to connect to</param>
        public SecureLogicConnectionToolServiceProxy(string hostName)
            : base(new LogicConnectionToolServiceProxy())
        {
            this.Hostname = hostName;
            // The cast always succeeds because the base constructor received a new
            // LogicConnectionToolServiceProxy.
            this.lct = (LogicConnectionToolServiceProxy)proxyClass;
        }

        /// <summary>
        /// Instantiates the network call to the remote system to invoke the webmethod that
        /// is named ReadTSFile on the other machine.
        /// </summary>
        /// <param name="reference">Garvevex universal reference</param>
        /// <returns>The contents of the TS File as a string</returns>
        public string ReadTSFile(string reference)
        {
            // The header is attached before each forwarded call, in both ReadTSFile and
            // WriteTSFile.
            AddSoapHeader();

            return lct.ReadTSFile(reference);
        }

        /// <summary>
        /// Instantiates the network call to the remote system to invoke the webmethod that
        /// is named WriteTSFile on the other machine.
        /// </summary>
        /// <param name="reference">Garvevex universal reference</param>
        /// <param name="lctFile">The LCT File to send</param>
        /// <param name="parseFile">flag passed to the web service indicating whether the file is parsed</param>
        public string WriteTSFile(string reference, string lctFile, bool parseFile)
        {
            AddSoapHeader();

            return lct.WriteTSFile(reference, lctFile, parseFile);
        }

        /// <summary>
        /// Open the Logic Connection Tool Service
        /// </summary>
        public void Open()
        {
            // A new proxy is built only when proxyClass is null. An existing proxyClass is left as
            // it is.
            if (proxyClass == null)
            {
                this.proxyClass = new LogicConnectionToolServiceProxy();
                // lct must be re-cast from the new proxy. Otherwise calls would keep going through
                // the old reference.
                this.lct = (LogicConnectionToolServiceProxy)proxyClass;
            }
        }

        /// <summary>
        /// Close the Logic Connection Tool Service
        /// </summary>
        public void Close()
        {
            // Dispose runs first, then lct is cleared. Calls through lct throw
            // NullReferenceException while it is null.
            Dispose();
            this.lct = null;
        }

        /// <summary>
        /// Sets the archive name to be associated with the selected database
        /// </summary>
        public string SctArchiveName
        {
            get
            {
                // Returns null when no archive has been set.
                return lct.archiveValue == null ? null : lct.archiveValue.Name;
            }
            set
            {
                // Null clears the archive and turns SCT URL mode off. Any other value, including
                // an empty string, turns it on.
                if (null == value) 
                {
                    this.IsSctUrl = false;

                    lct.archiveValue = null;
                }
                else
                {
                    this.IsSctUrl = true;

                    // An existing Archive is reused, and only its Name changes.
                    if (lct.archiveValue == null) 
                    {
                        lct.archiveValue = new Archive();
                    }

                    lct.archiveValue.Name = value;
                }
            }
        }
    }

}
