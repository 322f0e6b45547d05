/*
 * Checks the legacy SOAP login over plain HTTP against a ControllerServer that serves the
 * devices.xml table. A fresh adapter logs in as operator and installs the returned session as its
 * default context. A Bus built on that adapter then reads device 4. A second test expects a wrong
 * password to fail at login itself. Each test instance creates its own server and disposes it
 * afterwards.
 */
using System;
using System.IO;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using ControllerStandIn;
using Garvevex.Components.Soap;
using Microsoft.Extensions.Logging.Abstractions;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Xunit;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http.Tests
{
    /// <summary>The legacy login of 058 (RC2 credentials under the server's RSA key) over plain HTTP
    /// against the controller stand-in, then a read through the bus as 001 does.</summary>
    public sealed class LegacySoapJobsTests : IDisposable
    {
        static readonly MstpDevice Ahu = new MstpDevice(new GarvevexDevice("SITE", "NAE1"), 1, 4);
        readonly ControllerServer server = new ControllerServer(
            DeviceTable.Load(XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devices.xml"))), 0);

        public void Dispose() => server.Dispose();

        /// <summary>
        /// The prefix is built from the loopback address and the port the server reports, so the
        /// test works whatever port it bound.
        /// </summary>
        Task<AutoLogoutSoapContext> Login(LegacyGarvevexSoapAdapter adapter, string password) =>
            adapter.Login(LegacyGarvevexSoapAdapter.CreateHttpWebServicePrefix("127.0.0.1", (ushort)server.Port), "operator", password, CancellationToken.None);

        /// <summary>
        /// Every call builds a new HttpClient and SoapClient, so no session is shared between
        /// logins.
        /// </summary>
        static LegacyGarvevexSoapAdapter NewAdapter() =>
            new LegacyGarvevexSoapAdapter(NullLogger.Instance, new SoapClient(new HttpClient(new HttpClientHandler { CheckCertificateRevocationList = false }), NullLogger.Instance));

        [Fact]
        public async Task Legacy_login_over_http_then_reads()
        {
            var adapter = NewAdapter();
            // The read request names no session, so the logged-in context is installed as the
            // adapter's default before the Bus is built.
            adapter.UseDefaultContext(await Login(adapter, "Stand-in#1"));
            var bus = new Bus(adapter, NullLoggerFactory.Instance);
            var read = await bus.Submit(new ReadPropertyMultiple(Ahu.DeviceObject, 77), CancellationToken.None);
            Assert.Equal("AHU-1", read[Ahu.DeviceObject][77].ToString());
        }

        [Fact]
        public async Task Legacy_login_with_a_wrong_password_is_refused()
        {
            // The failure surfaces from Login itself, before any adapter context or Bus exists.
            await Assert.ThrowsAsync<InvalidCredentialsException>(() => Login(NewAdapter(), "wrong"));
        }
    }
}
