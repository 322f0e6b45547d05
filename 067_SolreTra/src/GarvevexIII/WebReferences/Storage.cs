/*
 * Client-side SOAP proxy that sends batches of samples to the historical data storage service with
 * a thirty-second timeout. When AdsInDifferentTimeZone is set, each store call first calls
 * GetAdsCurrentTime. It then sends the reference and the request through Invoke and returns the
 * reply string.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;

    using SolreTra.GarvevexIII.CoreXmlDatatypes;
    using SolreTra.GarvevexIII.WebServices.Interfaces;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="StorageSoap", Namespace="http://solretra.com/Garvevex/G3/WebServices")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(samplesSample[]))]
    public class Storage : GarvevexSoapHttpClientProtocol {
        
        public Storage() {
            this.Url = "http://localhost/GarvevexIII/WS/HistoricalData/Storage.asmx";
            // 30000 milliseconds, that is, thirty seconds per call.
            this.Timeout = 30000;
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/Garvevex/G3/WebServices/StoreSamples", RequestNamespace="http://solretra.com/Garvevex/G3/WebServices", ResponseNamespace="http://solretra.com/Garvevex/G3/WebServices", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public string StoreSamples(string reference, storeSamplesRequest storageRequest) {
            // The check and the GetAdsCurrentTime call run before Invoke, so any time lookup is
            // done ahead of sending the samples.
            if (AdsInDifferentTimeZone) {
                GetAdsCurrentTime();
            }
            // The reference and the request go out in that order, and the reply string is returned
            // unchanged.
            object[] results = this.Invoke("StoreSamples", new object[] {
                        reference,
                        storageRequest});
            return ((string)(results[0]));
        }
    }
}
