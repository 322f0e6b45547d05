/*
 * Calls the historical data web service over SOAP. GetTrendList and GetTrendSamples block until
 * the reply arrives, while BeginGetTrendSamples and EndGetTrendSamples split GetTrendSamples into
 * a start and a finish around the base class's asynchronous invoke. Every operation sends the
 * reference string as its first argument and returns the reply as an XML node, which the caller
 * reads. Each method that starts a call carries the LoginResult member as a SOAP header, so
 * whatever value that member holds at call time travels with the request.
 */
using SolreTra.Garvevex.WebServices.Interfaces;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using System.Xml;
using System;

namespace SolreTra.GarvevexIII.WebReferences
{
    /// <summary>
    /// SOAP client of the historical data service, with the methods that its Secure wrapper calls.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "CommonSoap", Namespace = "http://solretra.com/GarvevexIII/WebServices/HistoricalData")]
    public class Common : GarvevexSoapHttpClientProtocol
    {

        /// <summary>
        /// The default Url is a local host address. Assign Url before the first call to reach
        /// another server, because every Invoke and BeginInvoke uses the value current at that
        /// moment.
        /// </summary>
        public Common()
        {
            this.Url = "http://localhost/GarvevexIII/WS/HistoricalData/Common.asmx";
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/HistoricalData/GetTrendSamples", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/HistoricalData", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/HistoricalData", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.IAsyncResult BeginGetTrendSamples(string reference, XmlNode request, AsyncCallback userCallback, object userState)
        {
            // Returns at once without waiting for the reply. The argument order is the same as in
            // GetTrendSamples, and userState comes back to the callback through the IAsyncResult.
            return this.BeginInvoke("GetTrendSamples", new object[] { reference, request }, userCallback, userState);
        }

        public XmlNode EndGetTrendSamples(IAsyncResult userContext)
        {
            // Must be given the IAsyncResult that BeginGetTrendSamples returned. It waits if the
            // call has not finished and rethrows any error the call raised.
            object[] results = this.EndInvoke(userContext);
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/HistoricalData/GetTrendList", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/HistoricalData", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/HistoricalData", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetTrendList(string reference)
        {
            // Blocks until the reply arrives, and a SOAP fault from the service surfaces here as
            // an exception. The first element of the result array is the web method's return
            // value.
            object[] results = this.Invoke("GetTrendList", new object[] { reference });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/HistoricalData/GetTrendSamples", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/HistoricalData", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/HistoricalData", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetTrendSamples(string reference, XmlNode request)
        {
            object[] results = this.Invoke("GetTrendSamples", new object[] { reference, request });
            return (XmlNode)results[0];
        }
    }
}
