/*
 * SOAP client for the historical data service's GetTrendSamples operation, offered both as a
 * blocking call and as a Begin/End asynchronous pair. Both forms send a reference string and an
 * XML request node, and both return the single XML node the service answers with. The SoapHeader
 * and FFIHeaderExtension attributes are applied identically to the two forms, so either form sends
 * the same headers.
 */
using System;
using System.Web.Services.Protocols;
using System.Xml;
using System.ComponentModel;
using System.Web.Services;
using System.Web.Services.Description;

namespace SolreTra.Garvevex.WebReferences {
    [System.Web.Services.WebServiceBindingAttribute(Name="CommonSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/HistoricalData")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class HistoricalDataCommonProxy : SolreTra.GarvevexIII.WebReferences.GarvevexSoapHttpClientProtocol {

        /// <summary>
        /// Sets a default endpoint on the local machine. Callers assign Url to reach another
        /// server.
        /// </summary>
        public HistoricalDataCommonProxy() {
            this.Url = "http://localhost/GarvevexIII/WS/HistoricalData/Common.asmx";
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/HistoricalData/GetTrendSamples", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/HistoricalData", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/HistoricalData", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.IAsyncResult BeginGetTrendSamples(string reference, System.Xml.XmlNode request, System.AsyncCallback userCallback, object userState) {
            // The operation name passed here must match the one in the SOAP action attribute. The
            // returned IAsyncResult is the handle EndGetTrendSamples needs to collect the result.
            return this.BeginInvoke("GetTrendSamples", new object[] {
                        reference,
                        request}, userCallback, userState);
        }
        
        public System.Xml.XmlNode EndGetTrendSamples(System.IAsyncResult userContext) {
            // EndInvoke waits for the call to finish and rethrows any SOAP fault or transport
            // error raised during it. Element 0 of the results holds the XmlNode response.
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/HistoricalData/GetTrendSamples", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/HistoricalData", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/HistoricalData", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetTrendSamples(string reference, System.Xml.XmlNode request) {
            // Invoke blocks the calling thread until the response arrives or the call fails with
            // an exception.
            object[] results = this.Invoke("GetTrendSamples", new object[] {
                        reference,
                        request});
            return ((System.Xml.XmlNode)(results[0]));
        }
    }
}
