/*
 * Points the assembly's config at a free loopback port once, in the static constructor, before any
 * service client reads the endpoint. The test then hosts the licence service in-process and calls
 * it through the licensing manager. Starting and stopping the host and attaching and detaching the
 * event handler are paired in one try/finally, so later code sees neither. After the host stops,
 * the log file and a further failing call are checked.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Xml.Linq;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Service.LicenseService.Common;
using Evvedor.Service.Root;
using SimpleInjector;
using Xunit;

namespace Evvedor.Ui.ExternalInterface.MLDA.Impl.Tests
{
    /// <summary>
    /// 031's adapter through Evvedor.Mlda.LicenseManagerProxy to the licence service (012) on the net.tcp
    /// loopback endpoint that this assembly's config names (set to a free port before anything reads it).
    /// </summary>
    public class LicensingManagerTests
    {
        static LicensingManagerTests()
        {
            // Port 0 makes the OS choose a free port, which is released at once so the service
            // host can bind it.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            // Rewrites the running domain's own config file; Single throws unless exactly one add
            // element carries that key.
            var file = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
            var config = XDocument.Load(file);
            config.Descendants("add").Single(a => (string)a.Attribute("key") == "LicenseServiceEndPointAddress")
                .SetAttributeValue("value", $"net.tcp://127.0.0.1:{port}/CLC/LicensingService");
            config.Save(file);
        }

        [Fact]
        public void RefusedActivationRaisesNoLicenseUpdate()
        {
            var updated = false;
            EventHandler<LicenseUpdatedEventArgs> handler = (s, e) => updated = true;
            LicensingManager.LicenseUpdated += handler;
            var log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseService.log");
            // The old log is removed first so the check at the end sees only lines written in this
            // run.
            File.Delete(log);
            CompositionRoot.Initialize(new Container());
            var host = new LicenseServiceHost();
            host.StartServiceEndPoint();
            try
            {
                var manager = new LicensingManager();
                // Each call fails with a communication error, and none may raise LicenseUpdated,
                // which the flag records.
                Assert.ThrowsAny<CommunicationException>(() => manager.ActivateLicense(new ActivateRequest { ProductKey = new string('k', 36) }));
                Assert.ThrowsAny<CommunicationException>(() => manager.StartGraceLicense(new StartGraceRequest()));
                Assert.ThrowsAny<CommunicationException>(() => manager.GetFeatureInfo(new GetFeatureInfoRequest()));
                Assert.False(updated);
            }
            finally
            {
                host.OnServiceStop();
                LicensingManager.LicenseUpdated -= handler;
            }
            // Read after the host has stopped; the log must contain the assembly-validation
            // failure text.
            Assert.Contains("Assembly validation failed", File.ReadAllText(log));
            // With the host stopped, a call from a new manager must also fail.
            Assert.ThrowsAny<Exception>(() => new LicensingManager().GetAllLicenses());
        }
    }
}
