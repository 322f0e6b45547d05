using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Xml.Linq;
using Evvedor.Mlda;
using Evvedor.Service.LicenseService.Common;
using Evvedor.Service.Root;
using SimpleInjector;
using Xunit;

namespace Evvedor.Service.LicenseService.Tests
{
    public class LicenseServiceHostTests
    {
        /// <summary>Points the service and its client at 127.0.0.1 and a free port, before either reads its settings.</summary>
        private static void UseFreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var file = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
            var config = XDocument.Load(file);
            config.Descendants("add").Single(a => (string)a.Attribute("key") == "LicenseServiceEndPointAddress")
                .SetAttributeValue("value", "net.tcp://127.0.0.1:" + port + "/CLC/LicensingService");
            config.Save(file);
            ConfigurationManager.RefreshSection("appSettings");
        }

        [Fact]
        public void Service_starts_its_endpoint_and_refuses_calls_at_its_signature_checks()
        {
            UseFreePort();
            CompositionRoot.Initialize(new Container());
            var host = new LicenseServiceHost();
            host.StartServiceEndPoint();
            try
            {
                Assert.Equal(CommunicationState.Opened, host.ServiceHost.State);
                // The service's and the caller's Evvedor assemblies are not signed by the vendor, and the
                // Thales libraries are not there: ValidateAssembly refuses every session, before
                // any operation's own checks (ActivateLicense's product key check included).
                Assert.ThrowsAny<CommunicationException>(() => new LicenseManagerProxy().GetAllLicenses());
            }
            finally
            {
                host.OnServiceStop();
            }
            Assert.Null(host.ServiceHost);
            Assert.Contains("Assembly validation failed", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseService.log")));
        }
    }
}
