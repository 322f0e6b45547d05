/*
 * Wraps a private SOAP proxy for a monitoring-and-commanding service behind the
 * ISimpleMonitoringAndCommanding methods. The constructor gives a new MaC to the base class and
 * keeps it, cast back from proxyClass, in a read-only field. Each public call first runs
 * AddSoapHeader and then forwards its arguments unchanged to the matching proxy method, returning
 * the raw UnprocessedXml reply.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;
using SolreTra.Garvevex;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebReferences;

namespace SolreTra.GarvevexIII.WebServices
{
    public class SimpleSecureMonitoringAndCommanding : SecureWebServiceProtocol, ISimpleMonitoringAndCommanding
    {
        private readonly MaC commands;

        public SimpleSecureMonitoringAndCommanding() : this(string.Empty) { }

        public SimpleSecureMonitoringAndCommanding(string hostName) : base(new MaC()) {
            Hostname = hostName;
            // base(new MaC()) has already run by this point, so the proxy is read back through the
            // inherited proxyClass and cast, which makes its typed methods reachable.
            commands = (MaC) this.proxyClass;
        }

        public void SetHostname(String hostName) {
            Hostname = hostName;
        }

        public UnprocessedXml ReadPropertyMultiple(string reference, UnprocessedXml readRequest)
        {
            // Runs before every forwarded call, so whatever header it prepares is in place when
            // the proxy sends the request.
            AddSoapHeader();
            
            return commands.ReadPropertyMultiple(reference, readRequest);
        }

        public UnprocessedXml SendCommand(string reference, UnprocessedXml commandRequest)
        {
            AddSoapHeader();
            
            return commands.SendCommand(reference,commandRequest);
        }

        /// <remarks/>
        [DebuggerStepThrough()]
        [DesignerCategory("code")]
        [WebServiceBinding(Name = "MonitoringAndCommandingSoap", Namespace ="http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding")]
        private class MaC : GarvevexSoapHttpClientProtocol
        {
            public MaC() {
                // Nothing in this nested class changes the Url after this assignment.
                this.Url = "http://localhost/GarvevexIII/WS/Item/MonitoringAndCommanding.asmx";
            }

            /// <remarks/>
            [FFIHeaderExtensionAttribute]
            [SoapHeaderAttribute("LoginResult")]
            [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding/SendCommand")]
            public UnprocessedXml SendCommand(string reference, UnprocessedXml commandRequest) {
                // Invoke returns the reply values as an array; element 0 holds the method's return
                // value, cast here to UnprocessedXml.
                return (UnprocessedXml) this.Invoke("SendCommand", new object[] {
                            reference,
                            commandRequest})[0];
            }
            
            /// <remarks/>
            [FFIHeaderExtensionAttribute]
            [SoapHeaderAttribute("LoginResult")]
            [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding/ReadPropertyMultiple")]
            public UnprocessedXml ReadPropertyMultiple(string reference, UnprocessedXml readRequest) {
                return (UnprocessedXml) this.Invoke("ReadPropertyMultiple", new object[] {
                            reference,
                            readRequest})[0];
            }
        }
    }
}
