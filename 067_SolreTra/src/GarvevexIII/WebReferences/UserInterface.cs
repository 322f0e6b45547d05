/*
 * Calls the event user interface web service over SOAP. Most operations take an event list as an
 * XML node: acknowledge, discard, snooze, annotate, fetch events or annotations, and update.
 * Others take the reference string alone or with plain strings: top event, snooze all, annotation
 * support and the date-range query. Every method sends the reference first and hands back an XML
 * node for the caller to read. Acknowledge and discard also have Begin and End pairs around the
 * base class's asynchronous invoke, and each method that starts a call carries the LoginResult
 * member as a SOAP header.
 */
using SolreTra.Garvevex.Logging;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using SolreTra.GarvevexIII;
using System.Xml;
using System;

namespace SolreTra.GarvevexIII.WebReferences
{
    /// <summary>
    /// SOAP client of the event user interface service, with the methods that its Secure wrapper calls.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "UserInterfaceSoap", Namespace = "http://solretra.com/GarvevexIII/WebServices")]
    public class UserInterface : GarvevexSoapHttpClientProtocol , SolreTra.GarvevexIII.Security.IUserSecurityRecord
    {
        public SolreTra.GarvevexIII.Security.UserSecurityRecord UserSecurityRecord { get; set; }

        public SolreTra.GarvevexIII.Annotation AnnotationHeader { get; set; }

        public UserInterface()
        {
            // The default Url is a local host address on the event repository path, which differs
            // from the historical data and time service paths, so each client keeps its own Url.
            // Assign a new Url before the first call to reach another server.
            this.Url = "http://localhost/GarvevexIII/WS/EventRepository/UserInterface.asmx";
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/AcknowledgeEvents", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode AcknowledgeEvents(string reference, XmlNode eventList)
        {
            // The object array order must match the web method's parameter order, because the
            // wrapped document style writes the arguments as child elements in that order.
            object[] results = this.Invoke("AcknowledgeEvents", new object[] { reference, eventList });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/AddAnnotation", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode AddAnnotation(string reference, XmlNode eventList, string text)
        {
            // The annotation text is a third argument after the event list, so one request carries
            // the same text together with the whole list.
            object[] results = this.Invoke("AddAnnotation", new object[] { reference, eventList, text });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/AnnotationsSupported", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode AnnotationsSupported(string reference)
        {
            // Sends no event list. The answer comes back as an XML node rather than a bool, so the
            // caller has to read the result out of it.
            object[] results = this.Invoke("AnnotationsSupported", new object[] { reference });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/DiscardEvents", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.IAsyncResult BeginDiscardEvents(string reference, XmlNode eventList, AsyncCallback userCallback,
            object userState)
        {
            // Starts the same DiscardEvents web method that the blocking DiscardEvents calls, but
            // returns at once. Finish it with EndDiscardEvents, passing the IAsyncResult returned
            // here.
            return this.BeginInvoke("DiscardEvents", new object[] { reference, eventList }, userCallback, userState);
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/DiscardEvents", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode DiscardEvents(string reference, XmlNode eventList)
        {
            // Blocks until the service replies. A SOAP fault or a network failure surfaces as an
            // exception from Invoke, not as a null node.
            object[] results = this.Invoke("DiscardEvents", new object[] { reference, eventList });
            return (XmlNode)results[0];
        }

        public XmlNode EndAcknowledgeEvents(IAsyncResult userContext)
        {
            // Pairs with BeginAcknowledgEvents: pass the IAsyncResult it returned. This waits if
            // the call is still running and rethrows any error the call raised.
            object[] results = this.EndInvoke(userContext);
            return (XmlNode)results[0];
        }

        public XmlNode EndDiscardEvents(IAsyncResult userContext)
        {
            // Same shape as EndAcknowledgeEvents but for BeginDiscardEvents. The cast expects the
            // reply's first element to have been deserialised into an XmlNode.
            object[] results = this.EndInvoke(userContext);
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetAllEvents", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetAllEvents(string reference, string startDate, string endDate, string isDiscarded)
        {
            // The start date, end date and discarded flag all go over as strings, so their text
            // format is not checked here and the service decides how to read them.
            object[] results = this.Invoke("GetAllEvents", new object[] { reference, startDate, endDate, isDiscarded });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetAnnotations", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetAnnotations(string reference, XmlNode eventList)
        {
            // One round trip covers every event in the list, and all the answers come back inside
            // a single XML node.
            object[] results = this.Invoke("GetAnnotations", new object[] { reference, eventList });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetEvents", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetEvents(string reference, XmlNode eventList)
        {
            // Like GetAnnotations, one request carries the whole event list and one XML node comes
            // back.
            object[] results = this.Invoke("GetEvents", new object[] { reference, eventList });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetTopEvent", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetTopEvent(string reference)
        {
            // Takes only the reference. No list is sent, so the service alone chooses what comes
            // back.
            object[] results = this.Invoke("GetTopEvent", new object[] { reference });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/SnoozeAll", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode SnoozeAll(string reference)
        {
            // Takes only the reference, unlike SnoozeEvents, which names the events in an XML
            // list.
            object[] results = this.Invoke("SnoozeAll", new object[] { reference });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/SnoozeEvents", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode SnoozeEvents(string reference, XmlNode eventList)
        {
            // The list is sent as the second element after the reference, the same order used by
            // the other list-taking calls.
            object[] results = this.Invoke("SnoozeEvents", new object[] { reference, eventList });
            return (XmlNode)results[0];
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/UpdateEventList", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode UpdateEventList(string reference, XmlNode eventList)
        {
            // Sends the caller's node as the second argument and blocks until the reply arrives.
            // The result is the first element of the reply array.
            object[] results = this.Invoke("UpdateEventList", new object[] { reference, eventList });
            return (XmlNode)results[0];
        }
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/AcknowledgeEvents", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.IAsyncResult BeginAcknowledgEvents(string reference, XmlNode eventList, AsyncCallback userCallback, object userState)
        {
            // The web method name passed here is AcknowledgeEvents, so finish this call with
            // EndAcknowledgeEvents.
            return this.BeginInvoke("AcknowledgeEvents", new object[] { reference, eventList }, userCallback, userState);
        }

    }
}
