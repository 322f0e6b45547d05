/*
 * Asks the site's time service for the current time, for a UTC-to-local conversion, or for the
 * local time as text, each as a blocking SOAP call that sends no login header. The second
 * constructor points the default address at another host and port. TryGetLocalDateTime turns the
 * text reply, and any failure of the call, into a true or false answer with a parsed value.
 */
using System;
using System.Globalization;

namespace SolreTra.GarvevexIII.WebReferences
{
    /// <summary>
    /// SOAP client of the site's time service, which the clients use to keep in step with the
    /// server clock.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "TimeServiceSoap", Namespace = "http://solretra.com/GarvevexIII/WebServices/")]
    public class TimeService : GarvevexSoapHttpClientProtocol
    {
        public TimeService()
        {
            this.Url = "http://localhost/GarvevexIII/WS/TimeService.asmx";
        }

        /// <summary>Keeps the default path and swaps only the host and port.</summary>
        public TimeService(string targetHostName, int targetHostPort)
            : this()
        {
            // UriBuilder keeps the scheme and path of the default Url. Its Port setter throws
            // ArgumentOutOfRangeException for values below -1 or above 65535.
            UriBuilder enteredUrl = new UriBuilder(this.Url);
            enteredUrl.Host = targetHostName;
            enteredUrl.Port = targetHostPort;
            this.Url = enteredUrl.ToString();
        }

        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetCurrentTime", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public TimeStamp GetCurrentTime()
        {
            object[] results = this.Invoke("GetCurrentTime", new object[0]);
            return (TimeStamp)results[0];
        }

        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ConvertUtcToLocal", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public DateTime ConvertUtcToLocal(string utcTime)
        {
            // The UTC time goes over as a string, so its text format is whatever the service
            // accepts. The reply is deserialised into a DateTime.
            object[] results = this.Invoke("ConvertUtcToLocal", new object[] { utcTime });
            return (DateTime)results[0];
        }

        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetLocalDateTime", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetLocalDateTime()
        {
            object[] results = this.Invoke("GetLocalDateTime", new object[0]);
            return (string)results[0];
        }

        /// <summary>The site's local date and time; false when the site cannot be asked or its answer is no date.</summary>
        public bool TryGetLocalDateTime(out DateTime siteLocalTime)
        {
            try
            {
                // Invariant culture means the client's regional settings do not change how the
                // service's text is read. A null reply, or one that does not parse, gives false
                // with DateTime.MinValue.
                return DateTime.TryParse(GetLocalDateTime(), CultureInfo.InvariantCulture, DateTimeStyles.None, out siteLocalTime);
            }
            catch (Exception)
            {
                // Any exception from the SOAP call, such as a network failure or a SOAP fault,
                // ends up here. The out value is therefore set on every path before the method
                // returns.
                siteLocalTime = DateTime.MinValue;
                return false;
            }
        }
    }
}
