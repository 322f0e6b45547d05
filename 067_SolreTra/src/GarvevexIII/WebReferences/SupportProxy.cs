/*
 * Client-side SOAP proxy for the item support service, returning class, property, configuration,
 * command and enumeration views as raw XmlNode replies. Every synchronous operation sends two SOAP
 * headers: one from the public ArchiveValue field and one from the inherited LoginResult member.
 * ArchiveValue must therefore be set on the instance before a call, and it stays in effect for
 * later calls. Four of the seven operations also have Begin/End pairs; BeginInvoke finds the
 * operation by name, so these reuse the attributes of the synchronous method. Each call packs its
 * arguments into an object array in declared order and casts the first reply element to XmlNode.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Xml;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="SupportSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Item/Support")]
    public class SupportProxy : GarvevexSoapHttpClientProtocol {
        
        /// <summary>
        /// Shared across all calls on this instance: whatever value it holds when a call is made
        /// goes out as the ArchiveValue header, so changing it between calls changes later
        /// requests.
        /// </summary>
        public SolreTra.GarvevexIII.WebServices.Archive ArchiveValue;
        
        /// <remarks/>
        public SupportProxy() : this(false) {
        }
        
        /// <remarks/>
        public SupportProxy(bool isSctUrl) {
            // True chooses the alternate local endpoint and false the default one; the
            // parameterless constructor passes false.
            this.Url = isSctUrl ? "http://localhost/GarvevexIII/Tool/Item/Support.asmx" : "http://localhost/GarvevexIII/WS/Item/Support.asmx";
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Support/GetClassInfo", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetClassInfo(int classID, string classVersion, int filter) {
            // classID, classVersion and filter are sent unchanged in that order; the proxy does
            // not check the filter value.
            object[] results = this.Invoke("GetClassInfo", new object[] {
                        classID,
                        classVersion,
                        filter});
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Support/GetPropertyList", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetPropertyList(string reference, int classID, string classVersion, int filter) {
            // Same values as GetClassInfo plus a leading reference; the order must stay reference,
            // classID, classVersion, filter to match the web method.
            object[] results = this.Invoke("GetPropertyList", new object[] {
                        reference,
                        classID,
                        classVersion,
                        filter});
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Support/GetConfigView", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetConfigView(string reference, int classID, string classVersion) {
            // Unlike GetPropertyList, this takes no filter, so only three values are sent.
            object[] results = this.Invoke("GetConfigView", new object[] {
                        reference,
                        classID,
                        classVersion});
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Support/GetCommandView", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetCommandView(string reference) {
            // A single reference argument is sent, and the reply node is returned without
            // inspection.
            object[] results = this.Invoke("GetCommandView", new object[] {
                        reference});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Support/GetEnumSet", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetEnumSet(int setID) {
            // setID is sent as is; the variant that also takes a culture string is
            // GetEnumSetByCulture.
            object[] results = this.Invoke("GetEnumSet", new object[] {
                        setID});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Support/GetEnumSetByCulture", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetEnumSetByCulture(int setId, string culture) {
            // culture is passed as a plain string, and the proxy does not parse or check it.
            object[] results = this.Invoke("GetEnumSetByCulture", new object[] {
                        setId,
                        culture});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/Support/GetPropertyCommandView", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/Support", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetPropertyCommandView(string reference, ushort property) {
            // property is a ushort, so only ids from 0 to 65535 can be sent through this
            // signature.
            object[] results = this.Invoke("GetPropertyCommandView", new object[] {
                        reference,
                        property});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetEnumSetByCulture(int setId, string culture, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form of GetEnumSetByCulture; BeginInvoke looks the operation up by
            // name, so the ArchiveValue and LoginResult headers come from that method's
            // attributes.
            return this.BeginInvoke("GetEnumSetByCulture", new object[] {
                        setId,
                        culture}, callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetEnumSetByCulture(System.IAsyncResult asyncResult) {
            // Raises any error from the remote call; otherwise it returns the node from the first
            // reply slot.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetCommandView(string reference, System.AsyncCallback userCallback, object userState) {
            // userCallback and userState go to BeginInvoke unchanged and come back through the
            // IAsyncResult handed to the callback.
            return this.BeginInvoke("GetCommandView", new object[] {
                        reference}, userCallback, userState);
        }
        
        /// <summary>
        /// Pairs with BeginGetCommandView and blocks if that call has not yet finished.
        /// </summary>
        public System.Xml.XmlNode EndGetCommandView(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetEnumSet(int setId, System.AsyncCallback userCallback, object userState) {
            // The parameter is named setId here but setID on the synchronous method; only its
            // position in the array matters to the call.
            return this.BeginInvoke("GetEnumSet", new object[] {
                        setId}, userCallback, userState);
        }
        
        /// <summary>
        /// Pairs with BeginGetEnumSet and returns the node from the first reply slot.
        /// </summary>
        public System.Xml.XmlNode EndGetEnumSet(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetPropertyList(string reference, int classID, string classVersion, int filter, System.AsyncCallback userCallback, object userState) {
            // The same four values in the same order as GetPropertyList, so the reply matches the
            // synchronous call.
            return this.BeginInvoke("GetPropertyList", new object[] {
                        reference,
                        classID,
                        classVersion,
                        filter}, userCallback, userState);
        }
        
        /// <summary>
        /// Pairs with BeginGetPropertyList; any error from the remote call surfaces here.
        /// </summary>
        public System.Xml.XmlNode EndGetPropertyList(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }
    }
}
