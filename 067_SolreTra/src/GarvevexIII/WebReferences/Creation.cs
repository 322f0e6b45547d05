/*
 * Client proxy for the item-creation SOAP service. Each public method packs its arguments into an
 * object array and hands them, with the operation name, to the inherited Invoke or BeginInvoke. It
 * then casts element 0 of the returned array to the declared result type. The constructors only
 * choose the endpoint URL. The three public fields are shared state read at call time: every
 * operation sends ArchiveValue and LoginResult as SOAP headers, while DeleteItem and CreateItem
 * also send sigHeader and annotationHeader, so these must be set before the call that needs them.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Diagnostics.CodeAnalysis;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="CreationSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation")]
    public class Creation : GarvevexSoapHttpClientProtocol {
        /// <summary>
        /// Every operation in this class names this field in a SoapHeader attribute, so its current
        /// value goes out as a header on each call. Set it before the first call; changing it
        /// affects only later calls.
        /// </summary>
        public SolreTra.GarvevexIII.WebServices.Archive ArchiveValue;
        /// <summary>
        /// Only DeleteItem and CreateItem name this field in a SoapHeader attribute; the lookup and
        /// parent queries never send it.
        /// </summary>
        public SolreTra.GarvevexIII.AuditTrails.Signature sigHeader;
        /// <summary>
        /// Like sigHeader, this is sent as a header only by DeleteItem and CreateItem.
        /// </summary>
        public Annotation annotationHeader;


        /// <summary>
        /// The URL is built from a host name and a path choice. A null or empty hostname falls back
        /// to localhost, and isSctUrl picks the Tool path instead of the WS path. Example: hostname
        /// srv1 with isSctUrl true targets /GarvevexIII/Tool/Item/Creation.asmx on srv1, and with
        /// false targets /GarvevexIII/WS/Item/Creation.asmx. The host is inserted verbatim by
        /// string.Format, so a value such as srv1:8080 also carries a port.
        /// </summary>
        public Creation(string hostname, bool isSctUrl) {
            if (string.IsNullOrEmpty(hostname))
            {
                hostname = "localhost";
            }
            if (isSctUrl)
            {
                this.Url = string.Format("http://{0}/GarvevexIII/Tool/Item/Creation.asmx", hostname);
            }
            else
            {
                this.Url = string.Format("http://{0}/GarvevexIII/WS/Item/Creation.asmx", hostname);
            }
        }

        /// <summary>
        /// Gives the same endpoint as Creation(null, false), the WS path on localhost.
        /// </summary>
        public Creation() {
            this.Url = "http://localhost/GarvevexIII/WS/Item/Creation.asmx";
        }


        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Creation/GetValidChildTypes", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetValidChildTypes(string reference, bool useDictionary) {
            // GetValidChildTypes exists only in blocking form: the call waits for the reply, and a
            // SOAP fault from the service surfaces as an exception thrown by Invoke.
            object[] results = this.Invoke("GetValidChildTypes", new object[] {
                        reference,
                        useDictionary});
            // Invoke puts the operation's return value at index 0; the cast expects the reply body
            // to have been read as an XmlNode.
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Creation/GetPotentialParents", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetPotentialParents(string reference, int classId, int subClassId, string classVersion) {
            // The array order must match this method's parameter order, because Invoke pairs
            // values with parameters by position: reference, classId, subClassId, then
            // classVersion.
            object[] results = this.Invoke("GetPotentialParents", new object[] {
                        reference,
                        classId,
                        subClassId,
                        classVersion});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// Starts the same operation without blocking. The name string selects the metadata
        /// declared on GetPotentialParents, so the same SOAP action and headers apply. Keep the
        /// returned IAsyncResult for EndGetPotentialParents.
        /// </summary>
        public System.IAsyncResult BeginGetPotentialParents(string reference, int classId, int subClassId, string classVersion, System.AsyncCallback userCallback, object userState) {
            return this.BeginInvoke("GetPotentialParents", new object[] {
                        reference,
                        classId,
                        subClassId,
                        classVersion}, userCallback, userState);
        }
        
        /// <summary>
        /// Waits until the call started by BeginGetPotentialParents finishes, then returns its
        /// XmlNode or rethrows the error the call raised.
        /// </summary>
        public System.Xml.XmlNode EndGetPotentialParents(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Creation/GetPotentialParentsWithLevel", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetPotentialParentsWithLevel(string reference, int classId, int subClassId, string classVersion, int level) {
            // Same request as GetPotentialParents with level appended as the last wrapped
            // argument.
            object[] results = this.Invoke("GetPotentialParentsWithLevel", new object[] {
                        reference,
                        classId,
                        subClassId,
                        classVersion,
                        level});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form that uses the GetPotentialParentsWithLevel metadata; userCallback runs
        /// on completion and userState is handed back through the IAsyncResult.
        /// </summary>
        public System.IAsyncResult BeginGetPotentialParentsWithLevel(string reference, int classId, int subClassId, string classVersion, int level, System.AsyncCallback userCallback, object userState) {
            return this.BeginInvoke("GetPotentialParentsWithLevel", new object[] {
                        reference,
                        classId,
                        subClassId,
                        classVersion,
                        level}, userCallback, userState);
        }
        
        /// <summary>
        /// Must receive the IAsyncResult from BeginGetPotentialParentsWithLevel; it returns the
        /// XmlNode reply or rethrows the call's error.
        /// </summary>
        public System.Xml.XmlNode EndGetPotentialParentsWithLevel(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Creation/DeleteItem", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int DeleteItem(string reference, string childReference) {
            // DeleteItem sends all four headers, including the signature and annotation fields,
            // with reference and childReference as the two wrapped arguments.
            object[] results = this.Invoke("DeleteItem", new object[] {
                        reference,
                        childReference});
            // The reply is unboxed straight to int, so index 0 must hold an int.
            return ((int)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Creation/CreateItem", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Creation", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public SolreTra.GarvevexIII.WebServices.Interfaces.CreateItemResult CreateItem(string reference, System.Xml.XmlNode creationRequest) {
            // creationRequest is an XmlNode and goes out as literal XML inside the CreateItem
            // wrapper element.
            object[] results = this.Invoke("CreateItem", new object[] {
                        reference,
                        creationRequest});
            return ((SolreTra.GarvevexIII.WebServices.Interfaces.CreateItemResult)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking CreateItem; it sends the same four headers because the name selects the
        /// CreateItem metadata.
        /// </summary>
        public System.IAsyncResult BeginCreateItem(string reference, System.Xml.XmlNode creationRequest, System.AsyncCallback userCallback, object userState) {
            return this.BeginInvoke("CreateItem", new object[] {
                        reference,
                        creationRequest}, userCallback, userState);
        }
        
        /// <summary>
        /// Completes BeginCreateItem, returning the CreateItemResult or rethrowing the call's
        /// error.
        /// </summary>
        public SolreTra.GarvevexIII.WebServices.Interfaces.CreateItemResult EndCreateItem(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((SolreTra.GarvevexIII.WebServices.Interfaces.CreateItemResult)(results[0]));
        }
    }
}
