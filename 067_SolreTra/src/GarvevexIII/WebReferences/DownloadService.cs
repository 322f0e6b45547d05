/*
 * Client proxy for the download SOAP service, offering InitiateDownload and GetMacAddress both as
 * blocking calls and as Begin/End pairs. Every form sends the LoginResult header to a localhost
 * endpoint unless Url is changed after construction. A Begin call must be finished by passing its
 * IAsyncResult to the matching End method. That End method returns the reply or rethrows the
 * call's error.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    using System.Web.Services.Description;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="DownloadServiceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/DownloadService/")]
    public class DownloadService : GarvevexSoapHttpClientProtocol {
        public DownloadService() {
            this.Url = "http://localhost/GarvevexIII/WS/DownloadService.asmx";
        }
        
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/DownloadService/InitiateDownload", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/DownloadService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/DownloadService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void InitiateDownload(string reference, string transferData) {
            // A void operation: nothing is read from Invoke's result, and the call returns once
            // the service has replied or throws if it faulted.
            this.Invoke("InitiateDownload", new object[] {
                        reference,
                        transferData});
        }
        
        public System.IAsyncResult BeginInitiateDownload(string reference, string transferData, System.AsyncCallback callback, object asyncState) {
            // The name string selects the InitiateDownload metadata, so the LoginResult header
            // goes with this form too. callback runs when the reply arrives, and asyncState comes
            // back as IAsyncResult.AsyncState.
            return this.BeginInvoke("InitiateDownload", new object[] {
                        reference,
                        transferData}, callback, asyncState);
        }
        
        public void EndInitiateDownload(System.IAsyncResult asyncResult) {
            // Needed even though nothing is returned: it waits for completion and rethrows any
            // fault from the call started by BeginInitiateDownload.
            this.EndInvoke(asyncResult);
        }
        
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/DownloadService/GetMacAddress", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/DownloadService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/DownloadService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetMacAddress(string reference, string hostNameOrIp) {
            // hostNameOrIp is passed exactly as given, and the string at index 0 of the reply is
            // returned without checks.
            object[] results = this.Invoke("GetMacAddress", new object[] {
                        reference,
                        hostNameOrIp});
            return ((string)(results[0]));
        }
        
        public System.IAsyncResult BeginGetMacAddress(string reference, string hostNameOrIp, System.AsyncCallback callback, object asyncState) {
            // Non-blocking form of GetMacAddress with the same arguments and header.
            return this.BeginInvoke("GetMacAddress", new object[] {
                        reference,
                        hostNameOrIp}, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string reply of the matching BeginGetMacAddress call, or rethrows its error.
        /// </summary>
        public string EndGetMacAddress(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
    }
}
