/*
 * Client proxy for the logic-connection-tool SOAP service with ReadTSFile and WriteTSFile, both
 * blocking and both returning a string. Each call sends the archiveValue field and LoginResult as
 * SOAP headers, so archiveValue needs a value before calling. Both operations post to a localhost
 * endpoint unless Url is changed.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    using System.Web.Services.Description;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="LogicConnectionToolServiceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Item/LogicConnectionToolS" +
        "ervice")]
    public class LogicConnectionToolServiceProxy : GarvevexSoapHttpClientProtocol {
        /// <summary>
        /// The SoapHeader attributes below refer to this field by its exact lower-case name, and
        /// member lookup is case-sensitive, so renaming one without the other breaks the header
        /// binding.
        /// </summary>
        public SolreTra.GarvevexIII.WebServices.Archive archiveValue;
        
        public LogicConnectionToolServiceProxy() {
            this.Url = "http://localhost/GarvevexIII/WS/Item/LogicConnectionToolService.asmx";
        }
        
        /// <summary>
        /// The action and namespace strings are also split across literals and joined, so edits
        /// must keep the joined text unchanged.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("archiveValue")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/LogicConnectionToolService/Read" +
            "TSFile", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/LogicConnectionToolService", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/LogicConnectionToolService" +
            "", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ReadTSFile(string reference) {
            // Sends only reference and returns the reply string at index 0 unchanged.
            object[] results = this.Invoke("ReadTSFile", new object[] {
                        reference});
            return ((string)(results[0]));
        }
        
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("archiveValue")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/LogicConnectionToolService/Write" +
            "TSFile", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Item/LogicConnectionToolService", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Item/LogicConnectionToolService" +
            "", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string WriteTSFile(string reference, string lctFile, bool parseFile) {
            // Sends reference, the string lctFile and the parseFile flag in this order, and
            // returns the string reply.
            object[] results = this.Invoke("WriteTSFile", new object[] {
                        reference,
                        lctFile,
                        parseFile});
            return ((string)(results[0]));
        }
    }
}
