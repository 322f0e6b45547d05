/*
 * Client proxy for the integration SOAP service with five blocking operations. Each sends the
 * LoginResult header, passes its arguments through Invoke in parameter order, and returns element
 * 0 of the reply as an XmlNode. The parameterless constructor sets a localhost endpoint. The
 * second constructor runs it first and then swaps in another host and port while keeping the path.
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
    [System.Web.Services.WebServiceBindingAttribute(Name="IntegrationSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Integration")]
    public class IntegrationProxy : GarvevexSoapHttpClientProtocol {
        public IntegrationProxy() {
            this.Url = "http://localhost/GarvevexIII/WS/Integration/Integration.asmx";
        }

        /// <param name="targetHostName">The target host name.</param>
        /// <param name="targetHostPort">The target host port.</param>
        public IntegrationProxy(string targetHostName, int targetHostPort) : this() {
            // The URL set by this() is parsed, and only Host and Port are replaced, so scheme and
            // path stay. Example: ("srv2", 8080) targets
            // /GarvevexIII/WS/Integration/Integration.asmx on srv2 at port 8080. A port below -1
            // or above 65535 makes UriBuilder throw.
            UriBuilder builder = new UriBuilder(this.Url);
            builder.Host = targetHostName;
            builder.Port = targetHostPort;
            // ToString rebuilds the full URL from the changed parts and becomes the endpoint for
            // every later call.
            this.Url = builder.ToString();
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Integration/PassThruGetControllers", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode PassThruGetControllers(string reference) {
            // reference is the only argument, and the XmlNode at index 0 is returned as received.
            object[] results = this.Invoke("PassThruGetControllers", new object[] {
                        reference});
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Integration/GetUnmappedControllers", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetUnmappedControllers(string reference) {
            // Same shape as PassThruGetControllers: one reference argument and an XmlNode reply.
            object[] results = this.Invoke("GetUnmappedControllers", new object[] {
                        reference});
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Integration/GetUnmappedPoints", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetUnmappedPoints(string referenceTrunk, string referenceController, string classId) {
            // Sends two references and a class id, in the order shown; the class id is typed as a
            // string here.
            object[] results = this.Invoke("GetUnmappedPoints", new object[] {
                        referenceTrunk,
                        referenceController,
                        classId});
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Integration/GetDiscoveryStatus", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetDiscoveryStatus(string reference, int option, bool includeNodes, int engParm1, int engParm2, string engParm3) {
            // Six arguments are sent by position, so their order must match the parameter list;
            // the proxy neither checks nor changes any of them.
            object[] results = this.Invoke("GetDiscoveryStatus", new object[] {
                        reference,
                        option,
                        includeNodes,
                        engParm1,
                        engParm2,
                        engParm3});
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Integration/WriteEngPropertyMultiple", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Integration", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode WriteEngPropertyMultiple(string reference, int engParam1, int engParam2, string engParam3, System.Xml.XmlNode data) {
            // data goes out as literal XML after the three eng values, and the reply is read as an
            // XmlNode.
            object[] results = this.Invoke("WriteEngPropertyMultiple", new object[] {
                        reference,
                        engParam1,
                        engParam2,
                        engParam3,
                        data});
            return ((System.Xml.XmlNode)(results[0]));
        }
    }
}
