/*
 * Client proxy for the diagnostics SOAP service. Each method forwards its arguments through the
 * inherited Invoke under its operation name and sends only the LoginResult header. The methods
 * that return a value cast element 0 of the reply. The constructor sets a localhost endpoint and a
 * short timeout, and callers may overwrite both before calling.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    using System.Web.Services.Description;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="DiagnosticsSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/")]
    public class Diagnostics : GarvevexSoapHttpClientProtocol {
        public Diagnostics() {
            this.Url = "http://localhost/GarvevexIII/WS/Diagnostics.asmx";
            // Timeout is in milliseconds, so 15000 makes any call that gets no reply within 15
            // seconds fail with an exception instead of waiting longer.
            this.Timeout = 15000;
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/QueryTask", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public SolreTra.GarvevexIII.CoreXmlDatatypes.UnprocessedXml QueryTask(SolreTra.GarvevexIII.Constants.MMSTaskId task, string queryExpression) {
            // QueryTask and QueryTaskForString send the same two arguments in the same order and
            // differ only in how the reply is typed: UnprocessedXml here, a plain string below.
            object[] results = this.Invoke("QueryTask", new object[] {
                        task,
                        queryExpression});
            return ((SolreTra.GarvevexIII.CoreXmlDatatypes.UnprocessedXml)(results[0]));
        }
        
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/QueryTaskForString", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string QueryTaskForString(SolreTra.GarvevexIII.Constants.MMSTaskId task, string queryExpression) {
            // The string at index 0 is returned unchanged; there is no parsing on this side.
            object[] results = this.Invoke("QueryTaskForString", new object[] {
                        task,
                        queryExpression});
            return ((string)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/SetTraceLevel", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SetTraceLevel(string traceSwitchName, System.Diagnostics.TraceLevel newLevel) {
            // No result is read, but Invoke still blocks until the service answers, and a SOAP
            // fault is thrown as an exception. newLevel is a TraceLevel enum, which XmlSerializer
            // writes by member name.
            this.Invoke("SetTraceLevel", new object[] {
                        traceSwitchName,
                        newLevel});
        }
    }
}
