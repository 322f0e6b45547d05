/*
 * Wraps the generated MonitoringAndCommanding web-service proxy held in the base class's
 * proxyClass field, so that each request it starts is preceded by a call to AddSoapHeader. Most
 * methods are thin synchronous or Begin/End pairs that forward to the Commands view of that proxy
 * and return its result unchanged. The nav-view, file-read and compressed-write paths add zip,
 * unzip or deserialize steps around the service call. Archive name, annotation and signature
 * headers are stored on the proxy instance itself, not in this class. Open builds a new proxy only
 * when proxyClass is null, which is the state Close leaves behind.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Web.Services.Protocols;
using System.Xml;
using SolreTra.Garvevex;
using SolreTra.Garvevex.HelperClasses;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Every constructor passes a new MonitoringAndCommanding to the base class, so the cast in
    /// Commands holds for any instance this class creates.
    /// </summary>
    public sealed class SecureMonitoringAndCommanding : SecureWebServiceProtocol, IMonitoringAndCommandingProxy
    {
        private const int MaxSearchStringLen = 200;

        /// <summary>
        /// Returns the monitoring and commanding WebReferences proxy class.
        /// </summary>
        private MonitoringAndCommanding Commands
        {
            // The cast runs on each access rather than being cached, so it always sees the current
            // proxyClass. After Close sets that field to null, any member that calls through
            // Commands throws until Open has run again.
            get { return (MonitoringAndCommanding)proxyClass; }
        }

        /// <summary>
        /// Delegates to the single-string constructor, so Hostname holds an empty string until the
        /// caller assigns one.
        /// </summary>
        public SecureMonitoringAndCommanding() :this(string.Empty) {}

        /// <summary>
        /// Overloaded constructor that takes the name of a Site Director and returns a new
        /// SecureMonitoringAndCommanding instance configured to communicate to it.
        /// </summary>
        /// <param name="hostName">The name of the BAS site director server to contact.</param>
        /// <param name="isSctUrl">Identifies if the URL should be an .sct url.</param>
        public SecureMonitoringAndCommanding(string hostName, bool isSctUrl) : base(new MonitoringAndCommanding(hostName, isSctUrl))
        {
            // The host and .sct flag are handed to the proxy constructor and are also stored on
            // the base-class properties once the proxy exists.
            Hostname = hostName;
            IsSctUrl = isSctUrl;
        }

        /// <summary>
        /// Returns a new SecureMonitoringAndCommanding instance configured
        /// to communicate with the specified host (IP address).
        /// </summary>
        /// <param name="hostName">The IP address of a Site Director server.</param>
        public SecureMonitoringAndCommanding(string hostName) : base(new MonitoringAndCommanding())
        {
            // Only Hostname is assigned here. The proxy comes from its parameterless constructor,
            // and IsSctUrl is not touched.
            Hostname = hostName;
        }

        /// <summary>
        /// Returns a new SecureMonitoringAndCommanding instance configured
        /// to communicate with the specified host (IP address).
        /// </summary>
        /// <param name="hostName">The IP address of a Site Director server.</param>
        /// <param name="port">The port number to use to connect to the Site Director server.</param>
        public SecureMonitoringAndCommanding(string hostName, int port) : base(new MonitoringAndCommanding())
        {
            Hostname = hostName;
            // This is the only constructor that assigns Port. The other constructors leave Port as
            // the base class holds it.
            Port = port;
        }

        #region w3c web services methods

        #region GetNavViewList
        public NavigationView[] GetNavViewList(string reference, GetNavViewListInputWrapper inputWrapper)
        {
            // The SOAP header is attached before the forwarded call. Every synchronous and Begin
            // method below follows the same order.
            AddSoapHeader();
            return Commands.GetNavViewList(reference, inputWrapper);
        }

        public IAsyncResult BeginGetNavViewList(AsyncCallback userCallback, object userState)
        {
            // Defaults to a recursion depth of 0 and does not ask for the default nav view.
            return BeginGetNavViewList(0, false, userCallback, userState);
        }

        public IAsyncResult BeginGetNavViewList(int depth, bool returnDefault, AsyncCallback userCallback, object userState)
        {
            // The inner input object has to be created before its depth and default-view flag can
            // be set on it.
            GetNavViewListInputWrapper input = new GetNavViewListInputWrapper();
            input.input = new GetNavViewListInput();
            input.input.recursiveDepth = depth;
            input.input.returnDefaultNavView = returnDefault;
            AddSoapHeader();
            // Unlike the synchronous GetNavViewList, this overload takes no reference and always
            // sends an empty string.
            return Commands.BeginGetNavViewList(string.Empty, input, userCallback, userState);
        }

        public IList<NavigationView> EndGetNavViewList(IAsyncResult userContext)
        {
            // Returns the proxy's result with no further processing and no unzip step, unlike
            // EndGetNavView.
            return Commands.EndGetNavViewList(userContext);
        }

        #endregion GetNavViewList

        #region GetNavView
            /// <summary>
            /// Callers that hold the interface get the XmlNode form. It reuses the public
            /// GetNavView, which unzips the response, and then serializes the resulting navView
            /// back to XML. When the service returned no node, the null navView is passed to
            /// SerializeToXmlNode as is.
            /// </summary>
            XmlNode IMonitoringAndCommanding.GetNavView(string reference, NavigationViewType viewType, ushort viewId, int recursiveDepth,
                bool includeExtensions, int classId, string classVersion)
            {
                return XmlCereal.SerializeToXmlNode<navView>(GetNavView(reference, viewType, viewId, recursiveDepth, includeExtensions, classId, classVersion));
            }

            public navView GetNavView(string reference, NavigationViewType viewType, ushort viewId, int recursiveDepth, bool includeExtensions, int classId, string classVersion)
            {
                AddSoapHeader();
                // The service returns the nav view as a compressed XmlNode, not as a navView
                // object.
                var navViewNode = Commands.GetNavView(reference, viewType, viewId, recursiveDepth, includeExtensions, classId, classVersion);
                // Yields null when the service returned no node, because UncompressXmlNode maps a
                // missing node to null.
                return UncompressXmlNode(navViewNode);
            }

            /// <summary>
            /// Unzip main portion of navView
            /// </summary>
            /// <remarks>
            /// Unzips the compressed XML and deserializes it into a navView.
            /// </remarks>
            private static navView UncompressXmlNode(XmlNode xml)
            {
                navView ret = null;
                // A missing node maps to null instead of throwing. Callers such as EndGetNavView
                // are left to decide whether an empty result is an error.
                if (xml != null)
                {
                    // The whole outer XML of the node, including its own tags, is handed to
                    // UnzipFile. The text that comes back is deserialized as a navView.
                    ret = XmlCereal.Deserialize<navView>(FileCompressionUtilities.UnzipFile(xml.OuterXml));
                }
                return ret;
            }

            public IAsyncResult BeginGetNavView(string reference, ushort viewId, int recursiveDepth, bool includeExtensions, ClassId? classId, string classVersion, AsyncCallback userCallback, object userState)
            {
                AddSoapHeader();
                // A null classId is sent as -1, and any other value is cast to its integer. For
                // example, calling this with classId null and classVersion "" sends -1 together
                // with the empty version.
                return Commands.BeginGetNavView(reference, viewId, recursiveDepth, includeExtensions, classId.HasValue ? (int)classId.Value : -1, classVersion, userCallback, userState);
            }

            public IAsyncResult BeginGetNavView(string reference, NavigationViewType viewType, ushort viewId, int recursiveDepth, bool includeExtensions, ClassId? classId, string classVersion, AsyncCallback userCallback, object userState)
            {
                AddSoapHeader();
                // Same mapping as the overload above, but a NavigationViewType is also forwarded.
                return Commands.BeginGetNavView(reference, viewType, viewId, recursiveDepth, includeExtensions, classId.HasValue ? (int)classId.Value : -1, classVersion, userCallback, userState);
            }

            public CoreXmlDatatypes.node EndGetNavView(IAsyncResult userContext)
            {
                // No SOAP header is added here, because the matching Begin overloads attached it
                // before starting the request.
                XmlNode navViewNode = Commands.EndGetNavView(userContext);
                navView navViewObj;
                try
                {
                    // Any unzip or deserialize failure is rethrown as a GarvevexException with
                    // INTERNALERROR status, keeping the original as the inner exception.
                    navViewObj = UncompressXmlNode(navViewNode);
                }
                catch (Exception e)
                {
                    // The INTERNALERROR status lets callers tell a local decoding failure apart
                    // from the empty-result and service-error cases below.
                    throw new Garvevex.GarvevexException("Unable to deserialize the returned navView.", Constants.Status.INTERNALERROR, e);
                }
                // A missing response and a navView with no Item both count as empty and raise an
                // exception, so this method never returns null for those cases.
                if (navViewObj == null || navViewObj.Item == null)
                {
                    throw new Garvevex.GarvevexException("Garvevex returned an empty navView.");
                }
                else if (navViewObj.HasError)
                {
                    // The service's error code appears only in the message text. No Status value
                    // is passed here, unlike the deserialize failure above.
                    throw new Garvevex.GarvevexException("An error occured in Garvevex in the GetNavView web service (code = " + navViewObj.Error.code + ").");
                }
                // Only the root node of the tree is returned, not the navView wrapper around it.
                return navViewObj.RootNode;
            }
        #endregion GetNavView

        #region GetNavView - Not documented in the SDK
            /// <summary>
            /// Uses view id 52, no extensions, no class id and an empty class version. The call
            /// lands in the overload that adds the SOAP header and maps the null class id to -1.
            /// </summary>
            public IAsyncResult BeginGetNavView(string reference, int recursiveDepth, AsyncCallback userCallback, object userState)
            {
                ClassId? classid = null;
                string classVersion = string.Empty;
                return BeginGetNavView(reference, 52, recursiveDepth, false, classid, classVersion, userCallback, userState);
            }
            
            /// <summary>
            /// Same as the shortcut above, but the caller chooses whether extensions are included.
            /// </summary>
            public IAsyncResult BeginGetNavView(string reference, int recursiveDepth, bool extensions, AsyncCallback userCallback, object userState)
            {
                return BeginGetNavView(reference, 52, recursiveDepth, extensions, null, "", userCallback, userState);
            }
            
            /// <summary>
            /// When a class id is given, the recursion depth is fixed at 1, extensions are off and
            /// the class version is left empty.
            /// </summary>
            public IAsyncResult BeginGetNavView(string reference, ClassId classId, AsyncCallback userCallback, object userState)
            {
                return BeginGetNavView(reference, 52, 1, false, classId, "", userCallback, userState);
            }
            
            public IAsyncResult BeginGetNavView(string reference, ClassId classId, bool extensions, AsyncCallback userCallback, object userState)
            {
                // Depth-1 lookup for one class, with the caller choosing the extensions flag.
                return BeginGetNavView(reference, 52, 1, extensions, classId, "", userCallback, userState);
            }
        #endregion GetNavView - Not documented in the SDK

        #region ReadFile
            public IAsyncResult BeginReadFile(string reference, ClassAttr property, AsyncCallback userCallback, object userState)
            {
                AddSoapHeader();
                // Pairs with EndReadFile, which unzips the string the service returns.
                return Commands.BeginReadFileString(reference, property, userCallback, userState);
            }

            public string EndReadFile(IAsyncResult userContext)
            {
                // The string from EndReadFileString goes straight to UnzipFile, so the caller
                // receives the uncompressed file text.
                return FileCompressionUtilities.UnzipFile(Commands.EndReadFileString(userContext));
            }
        #endregion ReadFile

        public XmlNode GetViewList(string reference, bool activeViewsOnly, bool returnDefaultView, bool editMode, bool useDictionary)
            {
                AddSoapHeader();
                // Returns the raw XmlNode from the service with no unzip step, unlike GetNavView.
                return Commands.GetViewList(reference, activeViewsOnly, returnDefaultView, editMode, useDictionary);
            }

            public XmlNode GetView(string reference, int viewId, bool editMode, bool useDictionary)
            {
                AddSoapHeader();
                return Commands.GetView(reference, viewId, editMode, useDictionary);
            }

            #region Command - SendCommand
            public XmlNode SendCommand(string reference, XmlNode commandRequest)
            {
                AddSoapHeader();
                return Commands.SendCommand(reference, commandRequest);
            }

            public IAsyncResult BeginSendCommand(string reference, XmlNode commandRequest, string userName, AsyncCallback userCallback, object userState)
            {
                // The Begin variants of SendCommand and WritePropertyMultiple pass the caller's
                // userName to AddSoapHeader. Their synchronous versions use the parameterless
                // overload.
                AddSoapHeader(userName);
                return Commands.BeginSendCommand(reference, commandRequest, userCallback, userState);
            }

            public XmlNode EndSendCommand(IAsyncResult userContext)
            {
                return Commands.EndSendCommand(userContext);
            }
            #endregion SendCommand

            #region Command - WritePropertyMultiple
            public WritePropertyMultipleResult WritePropertyMultiple(string reference, XmlNode writeRequest)
            {
                AddSoapHeader();
                return Commands.WritePropertyMultiple(reference, writeRequest);
            }

            public IAsyncResult BeginWritePropertyMultiple(string reference, XmlNode writeRequest, string userName, AsyncCallback userCallback, object userState)
            {
                AddSoapHeader(userName);
                return Commands.BeginWritePropertyMultiple(reference, writeRequest, userCallback, userState);
            }

            public WritePropertyMultipleResult EndWritePropertyMultiple(IAsyncResult userContext)
            {
                return Commands.EndWritePropertyMultiple(userContext);
            }
            #endregion WritePropertyMultiple

            #region Command - ReadPropertyMultiple
            public ReadPropertyMultipleResult ReadPropertyMultiple(string reference, ReadPropertyInput readRequest)
            {
                AddSoapHeader();
                // The typed ReadPropertyInput is forwarded as given, and the typed result comes
                // back unchanged.
                return Commands.ReadPropertyMultiple(reference, readRequest);
            }

            public IAsyncResult BeginReadPropertyMultiple(string reference, ReadPropertyInput readRequest, AsyncCallback userCallback, object userState)
            {
                AddSoapHeader();
                return Commands.BeginReadPropertyMultiple(reference, readRequest, userCallback, userState);
            }

            public ReadPropertyMultipleResult EndReadPropertyMultiple(IAsyncResult userContext)
            {
                return Commands.EndReadPropertyMultiple(userContext);
            }
            #endregion ReadPropertyMultiple

            //====================================================================
            // FILE IO COMMANDS
            //====================================================================
            #region File I/O

            #region Read/Write String File
            public string ReadFileString(string reference, ushort property)
            {
                AddSoapHeader();
                // This synchronous read returns the service string without the UnzipFile step that
                // EndReadFile applies.
                return Commands.ReadFileString(reference, property);
            }
            public ushort WriteFileString(string reference, ushort property, string fileContent)
            {
                AddSoapHeader();
                return Commands.WriteFileString(reference, property, fileContent);
            }
            public IAsyncResult BeginWriteFile(string reference, ushort property, string fileContent, AsyncCallback userCallback, object userState)
            {
                AddSoapHeader();
                // Sends fileContent uncompressed. BeginWriteCompressedFile is the zipped form that
                // checks a size limit.
                return Commands.BeginWriteFileString(reference, property, fileContent, userCallback, userState);
            }

            public ushort EndWriteFile(IAsyncResult userContext)
            {
                // Both EndWriteFile and EndWriteCompressedFile finish through EndWriteFileString
                // and return its ushort result.
                return Commands.EndWriteFileString(userContext);
            }

            public IAsyncResult BeginWriteCompressedFile(string reference, ushort property, string fileContent, int maxCompressedFileSize, ushort classid, string fileExtension, AsyncCallback userCallback, object userState)
            {
                AddSoapHeader();
                // The content is zipped before the size check, so the limit applies to the
                // compressed text, not to fileContent.
                string compressedFileContents = FileCompressionUtilities.ZipFile(fileContent);
                // ASCIIEncoding yields one byte per character, so the byte count equals the length
                // of the compressed string.
                byte[] bytes = new System.Text.ASCIIEncoding().GetBytes(compressedFileContents);

                // For example, with maxCompressedFileSize set to 1000, a 1001-byte result throws
                // and nothing is sent. A result of exactly 1000 bytes goes through. The SOAP
                // header has already been added before the check.
                if (bytes.Length > maxCompressedFileSize)
                {
                    // An oversized file is reported with the COMMANDINGOBJECTLINKFAILED status.
                    throw new Garvevex.GarvevexException("Compressed file size of " + bytes.Length + " bytes is greater than the maximum compressed size of " + maxCompressedFileSize + " bytes.", Constants.Status.COMMANDINGOBJECTLINKFAILED);
                }

                // The advanced call sends the class id and file extension along with the
                // compressed text, not the original content.
                return Commands.BeginWriteFileStringAdvanced(reference, property, compressedFileContents, classid, fileExtension, userCallback, userState);
            }

            public ushort EndWriteCompressedFile(IAsyncResult userContext)
            {
                // Uses the same EndWriteFileString as EndWriteFile, so the result is the same kind
                // of ushort value.
                return Commands.EndWriteFileString(userContext);
            }
            #endregion Read/Write String File

            #region Read/Write Xml File
            public XmlNode ReadFileXml(string reference, ushort property)
            {
                AddSoapHeader();
                return Commands.ReadFileXml(reference, property);
            }

            public IAsyncResult BeginReadFileXml(string reference, ushort property, AsyncCallback userCallback, object userState)
            {
                AddSoapHeader();
                return Commands.BeginReadFileXml(reference, property, userCallback, userState);
            }

            public XmlNode EndReadFileXml(IAsyncResult userContext)
            {
                XmlNode fileXmlNode = Commands.EndReadFileXml(userContext);
                // A null response is returned as null. Otherwise the outer XML is unzipped and
                // deserialized back into an XmlNode, in the same way UncompressXmlNode handles nav
                // views.
                if (null != fileXmlNode)
                {
                    fileXmlNode = XmlCereal.Deserialize<XmlNode>(FileCompressionUtilities.UnzipFile(fileXmlNode.OuterXml));
                }
                return fileXmlNode;
            }
            public ushort WriteFileXml(string reference, ushort property, XmlNode fileContent)
            {
                AddSoapHeader();
                return Commands.WriteFileXml(reference, property, fileContent);
            }

            /// <summary>
            /// These XML writers each forward the reference, property and node to the like-named
            /// service method and return its ushort result, with no compression step.
            /// </summary>
            public ushort OrganizeAllItemsTree(string reference, ushort property, XmlNode fileContent)
            {
                AddSoapHeader();
                return Commands.OrganizeAllItemsTree(reference, property, fileContent);
            }

            public ushort ImportIntegration(string reference, ushort property, XmlNode fileContent)
            {
                AddSoapHeader();
                return Commands.ImportIntegration(reference, property, fileContent);
            }

            public ushort AddResourceFileExtensionXml(string reference, ushort property, XmlNode fileContent)
            {
                AddSoapHeader();
                return Commands.AddResourceFileExtensionXml(reference, property, fileContent);
            }

            public ushort CreateUpdateUserView(string reference, ushort property, XmlNode fileContent)
            {
                AddSoapHeader();
                return Commands.CreateUpdateUserView(reference, property, fileContent);
            }
            #endregion Read/Write Xml File

            public ushort WriteFile(string reference, ushort property, string fileContent, bool encoded, bool zipped)
            {
                AddSoapHeader();
                // Encoding and zipping are left to the caller. The encoded and zipped flags go to
                // the service, and fileContent is sent exactly as given.
                return Commands.WriteFile(reference, property, fileContent, encoded, zipped);
            }
            #endregion File I/O

            //====================================================================
            // BG Reports
            //====================================================================
            #region BG Reports
            public XmlNode GetReport(string reference, ReportInputWrapper inputWrapper)
            {
                AddSoapHeader();
                // The report request is forwarded in its wrapper, and the XmlNode reply is
                // returned unprocessed.
                return Commands.GetReport(reference, inputWrapper);
            }

            public bool GetDormantUserAccountReport(string references, Guid requestId)
            {
                AddSoapHeader();
                // Each of the three dormant-account calls here takes a requestId Guid and forwards
                // it unchanged to the service.
                return Commands.GetDormantUserAccountReport(references, requestId);
            }

            public XmlNode FetchDormantUserAccountData(Guid requestId)
            {
                AddSoapHeader();
                return Commands.FetchDormantUserAccountData(requestId);
            }

            public bool SetFetchComplete(Guid requestId)
            {
                AddSoapHeader();
                return Commands.SetFetchComplete(requestId);
            }
            #endregion BG Reports
        #endregion w3c web services methods

        #region MonitoringAndCommanding specific methods
        public void Open()
        {
            // Builds a proxy only when proxyClass is null. An instance that is still open keeps
            // its existing proxy and headers.
            if (proxyClass == null)
            {
                // The new proxy comes from the parameterless MonitoringAndCommanding constructor.
                proxyClass = new MonitoringAndCommanding();
            }
        }

        public void Close()
        {
            // Dispose runs first and proxyClass is cleared afterwards. From then on Commands
            // yields null until Open is called.
            Dispose();
            proxyClass = null;
        }
            #region Helper Functions
        /// <summary>
        /// Gets or sets the name of the Site Director archive for which the SecureMonitoringAndCommanding methods will interface to.
        /// </summary>
        /// <returns>The name of the site director archive. Returns null if the archive name is not specified.</returns>
        public string SctArchiveName 
        {
            get
            {
                // Returns null when the proxy has no Archive object; otherwise it returns that
                // object's Name.
                if (Commands.ArchiveValue == null)
                    return null;
                else
                    return Commands.ArchiveValue.Name;
            }
            set
            {
                // Null drops the archive and turns .sct URLs off. Any other value, including an
                // empty string, turns them on and reuses the existing Archive object, creating one
                // only when none exists. For example, assigning "A" and then "B" keeps a single
                // Archive whose Name changes from A to B.
                if (value == null)
                {
                    IsSctUrl = false; //Server proxy is no longer using .sct URL
                    Commands.ArchiveValue = null;
                }
                else
                {
                    IsSctUrl = true;
                    if (Commands.ArchiveValue == null)
                        Commands.ArchiveValue = new WebServices.Archive();
                    Commands.ArchiveValue.Name = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets an Annotation.
        /// </summary>
        /// <returns>The Annotation.</returns>
        public Annotation AnnotationHeader 
        {
            get
            {
                // Reads and writes the proxy's annHeader field directly, and nothing is kept in
                // this class. A proxy created by Open after Close therefore starts without the
                // annotation.
                return Commands.annHeader;
            }
            set 
            {
                Commands.annHeader = value;
            }
        }

        /// <summary>
        /// Gets or sets an Audit Trail Signature.
        /// </summary>
        /// <returns>The Audit Trail Signature.</returns>
        public SolreTra.GarvevexIII.AuditTrails.Signature SignatureHeader  
        {
            get 
            {
                // Like AnnotationHeader, the signature lives only on the current proxy's sigHeader
                // field.
                return Commands.sigHeader;
            }
            set 
            {
                Commands.sigHeader = value;
            }
        }

        /// <summary>
        /// Determines if a BACnet device can be registered.
        /// </summary>
        /// <param name="reference">Reference of the BACnet connection provider.</param>
        /// <returns>True, if a BACnet device can be registered; otherwise, false.</returns>
        public bool CanAddBACnetDevice(string reference)
        {
            AddSoapHeader();

            // Returns the service's answer for the given connection-provider reference unchanged.
            return Commands.CanAddBACnetDevice(reference);
        }

        /// <summary>
        /// Determines if a BACnet device can be registered. (Aynchronous operation).
        /// </summary>
        /// <param name="reference">Reference of the BACnet connection provider.</param>
        /// <param name="userCallback">The user defined call back delegate.</param>
        /// <param name="userState">The user defined state.</param>
        /// <returns>The asynchronous operation result.</returns>
        public IAsyncResult BeginCanAddBACnetDevice(string reference, AsyncCallback userCallback, object userState)
        {
            AddSoapHeader();

            return Commands.BeginCanAddBACnetDevice(reference, userCallback, userState);
        }

        /// <summary>
        /// Ends the BeginCanAddBACnetDevice asynchronous operation.
        /// </summary>
        /// <param name="userContext">The asynchronous operation result.</param>
        /// <returns>True, if a BACnet device can be registered; otherwise, false.</returns>
        public bool EndCanAddBACnetDevice(IAsyncResult userContext)
        {
            // No header is added here, because BeginCanAddBACnetDevice attached it.
            return Commands.EndCanAddBACnetDevice(userContext);
        }

        #endregion
        #endregion
    }
}
