/*
 * Calls the archive web service over SOAP, with one method for each remote operation. Each method
 * packs its arguments into an object array and passes it to the inherited Invoke or BeginInvoke,
 * which builds the request from the method's SOAP attributes and returns the decoded reply as an
 * object array. Every operation sends two SOAP headers: the inherited LoginResult member and the
 * public ArchiveValue field, so whatever a caller stores in ArchiveValue before a call is what the
 * service receives with it. OpenArchive and RetrieveArchiveNames also have Begin/End pairs, and
 * each End method must get the IAsyncResult from its own Begin method.
 */
using System.Xml;
using System;

namespace SolreTra.GarvevexIII.WebReferences
{
    /// <summary>
    /// SOAP client of the archive service, with the methods that its Secure wrapper calls.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "ArchiveInterfaceSoap", Namespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive")]
    public class ArchiveInterfaceProxy : GarvevexSoapHttpClientProtocol
    {
        /// <summary>
        /// Header object for every operation in this class. It starts as a fresh Archive instance
        /// and is read again at each call, so callers set it before the call it should go with.
        /// Because it is one shared field, calls on the same proxy that need different archive
        /// headers must not overlap.
        /// </summary>
        public SolreTra.GarvevexIII.WebServices.Archive ArchiveValue = new SolreTra.GarvevexIII.WebServices.Archive();

        /// <summary>
        /// Sets only the default endpoint, which points at the service on the local machine. Invoke
        /// reads Url at call time, so a caller that needs another host can replace it after
        /// construction.
        /// </summary>
        public ArchiveInterfaceProxy()
        {
            this.Url = "http://localhost/GarvevexIII/WS/Archive/Archive.asmx";
        }

        /// <summary>
        /// These attributes are the same for every archive operation. The binding is
        /// document/literal with Wrapped parameters, so the arguments travel inside one element
        /// named after the operation in the archive namespace. Both headers named in
        /// SoapHeaderAttribute are taken from the members of those names on this object. The ushort
        /// returned is a status code set by the service.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/BackupArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort BackupArchive()
        {
            // Invoke finds the operation by this name, so the string must match the name of the
            // method that carries the attributes. The empty array produces a request element with
            // no children.
            object[] results = this.Invoke("BackupArchive", new object[] {  });
            // results[0] holds the deserialized return value. The cast unboxes to ushort, which
            // works because the serializer builds that type from the declared return type. For a
            // reply of 3, results is the one-element array {3} and the method returns 3. A SOAP
            // fault is thrown by Invoke before this line runs.
            return (ushort)results[0];
        }

        /// <summary>
        /// Starts OpenArchive without blocking. The attributes repeat those of OpenArchive, so the
        /// same action, namespaces and headers are used. The reply is read later with
        /// EndOpenArchive.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/OpenArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.IAsyncResult BeginOpenArchive(AsyncCallback userCallback, Object userState)
        {
            // userCallback runs when the reply arrives, and userState comes back through the
            // AsyncState of the returned IAsyncResult, so a caller can tell concurrent requests
            // apart.
            return this.BeginInvoke("OpenArchive", new object[] {  }, userCallback, userState);
        }

        /// <summary>
        /// Asynchronous form of RetrieveArchiveNames. Its reply must be read with
        /// EndRetrieveArchiveNames, which casts it to XmlNode.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/RetrieveArchiveNames", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.IAsyncResult BeginRetrieveArchiveNames(AsyncCallback userCallback, Object userState)
        {
            // The operation name passed here, not the name of this Begin method, decides which
            // request is built.
            return this.BeginInvoke("RetrieveArchiveNames", new object[] {  }, userCallback, userState);
        }

        /// <summary>
        /// Same pattern as BackupArchive: no arguments, and the status comes from the first element
        /// of the result.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/CloseArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort CloseArchive()
        {
            object[] results = this.Invoke("CloseArchive", new object[] {  });
            return (ushort)results[0];
        }

        /// <summary>
        /// Sends CopyArchiveName as the only wrapped parameter, along with the ArchiveValue header.
        /// In the Wrapped style the parameter name becomes the XML element name, so renaming the
        /// parameter changes the request the service receives.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/CopyArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort CopyArchive(string CopyArchiveName)
        {
            // The arguments go into the array in the same order as the method's parameters,
            // because Invoke matches them by position.
            object[] results = this.Invoke("CopyArchive", new object[] { CopyArchiveName });
            return (ushort)results[0];
        }

        /// <summary>
        /// No arguments; whatever the service needs to know about the archive can only come from
        /// the two headers.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/CreateArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort CreateArchive()
        {
            object[] results = this.Invoke("CreateArchive", new object[] {  });
            return (ushort)results[0];
        }

        /// <summary>
        /// Like CreateArchive, this takes no arguments, so which archive the service acts on
        /// depends on the headers alone.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/DeleteArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort DeleteArchive()
        {
            object[] results = this.Invoke("DeleteArchive", new object[] {  });
            return (ushort)results[0];
        }

        /// <summary>
        /// Completes a call started by BeginOpenArchive, blocking if the reply has not arrived yet.
        /// EndInvoke rethrows any fault from the call. Passing the IAsyncResult from
        /// BeginRetrieveArchiveNames instead would fail at the ushort cast, because that reply
        /// holds an XmlNode.
        /// </summary>
        public ushort EndOpenArchive(IAsyncResult userContext)
        {
            object[] results = this.EndInvoke(userContext);
            return (ushort)results[0];
        }

        /// <summary>
        /// Completes a call started by BeginRetrieveArchiveNames. A result from BeginOpenArchive
        /// would fail here, because its boxed ushort cannot be cast to XmlNode.
        /// </summary>
        public XmlNode EndRetrieveArchiveNames(IAsyncResult userContext)
        {
            object[] results = this.EndInvoke(userContext);
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Takes four wrapped parameters. exportDateTime travels as a string, so its format is
        /// whatever the caller builds and is not checked here. full is sent as an XML boolean.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/ExportArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort ExportArchive(string reference, string exportName, string exportDateTime, bool full)
        {
            // For example, ExportArchive("r", "e", "t", true) builds {"r", "e", "t", true}, with
            // index 3 holding the boxed bool.
            object[] results = this.Invoke("ExportArchive", new object[] { reference, exportName, exportDateTime, full });
            return (ushort)results[0];
        }

        /// <summary>
        /// Returns a deserialized objects instance instead of a status code. The final cast relies
        /// on the declared return type telling the serializer which type to build.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GetDeleteUnboundReferences", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public GarvevexIII.CoreXmlDatatypes.objects GetDeleteUnboundReferences(string reference)
        {
            object[] results = this.Invoke("GetDeleteUnboundReferences", new object[] { reference });
            return (GarvevexIII.CoreXmlDatatypes.objects)results[0];
        }

        /// <summary>
        /// Like ExportArchive without a date: reference, importName and full are sent in that
        /// order.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/ImportArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort ImportArchive(string reference, string importName, bool full)
        {
            object[] results = this.Invoke("ImportArchive", new object[] { reference, importName, full });
            return (ushort)results[0];
        }

        /// <summary>
        /// Takes only reference and returns a ushort status. The ArchiveValue header is still sent,
        /// as with every operation here.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/LoadSimulationDevice", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort LoadSimulationDevice(string reference)
        {
            object[] results = this.Invoke("LoadSimulationDevice", new object[] { reference });
            return (ushort)results[0];
        }

        /// <summary>
        /// Synchronous counterpart of BeginOpenArchive and EndOpenArchive. Both routes send the
        /// same action and end with the same ushort cast.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/OpenArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort OpenArchive()
        {
            object[] results = this.Invoke("OpenArchive", new object[] {  });
            return (ushort)results[0];
        }

        /// <summary>
        /// Returns a WritePropertyMultipleResult instead of a status. archiveSource, source and
        /// destination are sent in that order.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/PasteArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult PasteArchive(string archiveSource, string source, string destination)
        {
            object[] results = this.Invoke("PasteArchive", new object[] { archiveSource, source, destination });
            return (GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult)results[0];
        }

        /// <summary>
        /// sources and destinations are serialized as XML arrays exactly as given. Nothing on this
        /// side checks that their lengths agree.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/PasteExtensionsArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult PasteExtensionsArchive(string archiveSource, string[] sources, string[] destinations)
        {
            object[] results = this.Invoke("PasteExtensionsArchive", new object[] { archiveSource, sources, destinations });
            return (GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult)results[0];
        }

        /// <summary>
        /// restoreName is the only argument. The result is a ushort status like the other archive
        /// operations.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/RestoreArchive", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort RestoreArchive(string restoreName)
        {
            object[] results = this.Invoke("RestoreArchive", new object[] { restoreName });
            return (ushort)results[0];
        }

        /// <summary>
        /// Returns the reply as a raw XmlNode, and the caller reads the names from its XML.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/RetrieveArchiveNames", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode RetrieveArchiveNames()
        {
            object[] results = this.Invoke("RetrieveArchiveNames", new object[] {  });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Same shape as RetrieveArchiveNames, with the same XmlNode cast, for the operation named
        /// RetrieveBackupNames.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/RetrieveBackupNames", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode RetrieveBackupNames()
        {
            object[] results = this.Invoke("RetrieveBackupNames", new object[] {  });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Same shape as RetrieveArchiveNames, for the operation named RetrieveExportNames.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/RetrieveExportNames", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode RetrieveExportNames()
        {
            object[] results = this.Invoke("RetrieveExportNames", new object[] {  });
            return (XmlNode)results[0];
        }
    }
}
