/*
 * Tests the SOAP client against a fake HTTP handler that replies with a fixed status and body and
 * records the request it received, so no network is used. The checks cover the posted envelope,
 * the resolved URL and the SOAPAction header, how a fault or a failure status becomes
 * SoapException, how character references in replies are decoded, and how LoginResult parses its
 * token and handles a missing namespace.
 */
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using Garvevex.Components.Soap;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Components.Login;
using Garvevex.Components.Soap.Containers;
using Xunit;

public class SoapClientTests
{
    static readonly XNamespace Ns = "http://solretra.com/test";

    // Answers every request with a fixed status and body, and keeps what it was sent.
    class ReplyHandler : HttpMessageHandler
    {
        /// <summary>
        /// Status and body are fixed at construction, and every SendAsync answers with a new
        /// response carrying them.
        /// </summary>
        readonly HttpStatusCode status; readonly string body;
        public HttpRequestMessage Request; public string RequestBody;
        public ReplyHandler(HttpStatusCode status, string body) { this.status = status; this.body = body; }
        protected override async Task<HttpResponseMessage> SendAsync(HttpRequestMessage request, CancellationToken ct)
        {
            // The body is read here, while the request content is still available, so tests can
            // parse what was sent afterwards.
            Request = request; RequestBody = await request.Content.ReadAsStringAsync();
            return new HttpResponseMessage(status) { Content = new StringContent(body, System.Text.Encoding.UTF8, "text/xml") };
        }
    }

    static SoapEnvelope Envelope() =>
        SoapEnvelope.Create(new SoapHeader(new XElement[0]), new SoapBody(new XElement(Ns + "Ping", "1")));

    [Fact]
    public async Task SendPostsTheEnvelopeAndReturnsTheReply()
    {
        // The reply contains a bare ampersand, which is not well-formed XML, yet it must still
        // parse to the text a & b.
        var handler = new ReplyHandler(HttpStatusCode.OK, "<r>a & b</r>");
        var client = new SoapClient(new HttpClient(handler));

        var reply = await client.Send("Item/Test.asmx", Envelope(), new[] { new RequestHeader("SOAPAction", "http://solretra.com/test/Ping") },
            CancellationToken.None, null, null);

        Assert.Equal("a & b", reply.Root.Value);
        // The relative path is appended to the client's default base address.
        Assert.Equal("http://localhost/GarvevexIII/WS/Item/Test.asmx", handler.Request.RequestUri.ToString());
        Assert.Equal("http://solretra.com/test/Ping", handler.Request.Headers.GetValues("SOAPAction").Single());
        var sent = XDocument.Parse(handler.RequestBody);
        Assert.Equal("1", sent.Descendants(Ns + "Ping").Single().Value);
    }

    [Fact]
    public async Task FaultRaisesSoapException()
    {
        var fault = "<s:Envelope xmlns:s='http://schemas.xmlsoap.org/soap/envelope/'><s:Body><s:Fault>" +
                    "<faultcode>s:Client</faultcode><faultstring>Invalid user</faultstring></s:Fault></s:Body></s:Envelope>";
        var client = new SoapClient(new HttpClient(new ReplyHandler(HttpStatusCode.InternalServerError, fault)));

        // The 500 status carries a fault envelope, and the exception exposes its faultstring.
        var ex = await Assert.ThrowsAsync<SoapException>(() => client.Send("x.asmx", Envelope(), new RequestHeader[0]));
        Assert.Equal("Invalid user", ex.SoapFault.FaultString);
    }

    [Fact]
    public async Task ErrorStatusWithoutFaultRaisesSoapException()
    {
        var client = new SoapClient(new HttpClient(new ReplyHandler(HttpStatusCode.NotFound, "not found")));
        var ex = await Assert.ThrowsAsync<SoapException>(() => client.Send("x.asmx", Envelope(), new RequestHeader[0]));
        // A 404 with a plain-text body still raises SoapException, but no fault is parsed from it.
        Assert.Null(ex.SoapFault);
    }

    [Fact]
    public void LoginResultNeedsAnXmlToken()
    {
        // The token text must parse as XML; a non-XML token makes the constructor throw.
        Assert.Throws<SoapException>(() => new LoginResult(Ns.NamespaceName, "not xml", new LoginUser(1, "u")));
        var xml = new LoginResult(Ns.NamespaceName, "<token>t</token>", new LoginUser(1, "u")).ToXml();
        Assert.Equal("t", xml.Descendants("token").Single().Value);
    }

    [Fact]
    public async Task NumericCharacterReferencesInTheReplyAreKept()
    {
        var client = new SoapClient(new HttpClient(new ReplyHandler(HttpStatusCode.OK, "<r>caf&#233; &#x263A;</r>")));

        var reply = await client.Send("x.asmx", Envelope(), new RequestHeader[0]);

        // Decimal and hex character references decode to the same characters as literal text
        // would.
        Assert.Equal("caf\u00e9 \u263a", reply.Root.Value);
    }

    [Fact]
    public void LoginResultWithoutANamespaceIsWrittenUnqualified()
    {
        var xml = new LoginResult(null, "<token>t</token>", new LoginUser(1, "u")).ToXml();
        // A null namespace yields an element in no namespace.
        Assert.Equal(XNamespace.None, xml.Name.Namespace);
        Assert.Equal("t", xml.Descendants("token").Single().Value);
    }
}
