/*
 * Client proxy for the event-storage SOAP service with a single operation, StoreEvent. That
 * operation sends an event object under the LoginResult header. The constructor sets a localhost
 * endpoint and a 30-second timeout.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Diagnostics.CodeAnalysis;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="EventStorageSoap", Namespace="http://solretra.com/GarvevexIII/WebServices")]
    public partial class EventStorageProxy : GarvevexSoapHttpClientProtocol {
        public EventStorageProxy() {
            this.Url = "http://localhost/GarvevexIII/WS/EventRepository/EventStorage.asmx";
            // Milliseconds: 30000 lets a call wait up to 30 seconds before failing.
            this.Timeout = 30000;
        }
        
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/StoreEvent", RequestNamespace="http://solretra.com/GarvevexIII/WebServices", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void StoreEvent(string reference, [System.Xml.Serialization.XmlElementAttribute(Namespace="http://solretra.com/GarvevexIII/2002/1/EventAndAudit")] SolreTra.GarvevexIII.EventManagement.FmsEvent fms_event) {
            // When AdsInDifferentTimeZone is true, GetAdsCurrentTime runs before the event is
            // sent, so its work completes ahead of Invoke; its return value is not used here.
            if (AdsInDifferentTimeZone) {
                GetAdsCurrentTime();
            }
            // The XmlElement attribute on fms_event puts that element in the EventAndAudit
            // namespace rather than the request namespace; the call returns nothing and throws on
            // a fault.
            this.Invoke("StoreEvent", new object[] {
                        reference,
                        fms_event});
        }
    }
}
