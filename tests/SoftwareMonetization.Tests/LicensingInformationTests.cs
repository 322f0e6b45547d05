/*
 * Checks that the licensing queries answer "not licensed" both when nothing listens on the service
 * endpoint and when the service runs but refuses the caller. The static constructor picks a free
 * loopback port and writes it into this assembly's config before anything reads the endpoint
 * setting. The test then queries with no service running, starts the service host on that port,
 * and queries again. Finally it reads the service log for the refusal.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Xml.Linq;
using Evvedor.Service.LicenseService.Common;
using Evvedor.Service.Root;
using SimpleInjector;
using SolreTra.SoftwareMonetization;
using Xunit;

namespace SoftwareMonetization.Tests
{
    /// <summary>
    /// 070's licence queries through Evvedor.Mlda.LicenseManagerProxy, on the net.tcp loopback endpoint
    /// that this assembly's config names (set to a free port before anything reads it).
    /// </summary>
    public class LicensingInformationTests
    {
        static LicensingInformationTests()
        {
            // Port 0 lets the operating system choose a free port, and the listener is stopped
            // right away so the service can bind that port later.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var file = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
            var config = XDocument.Load(file);
            // Single throws unless exactly one add element carries this key, so a config without
            // it fails the whole class at once.
            config.Descendants("add").Single(a => (string)a.Attribute("key") == "LicenseServiceEndPointAddress")
                .SetAttributeValue("value", $"net.tcp://127.0.0.1:{port}/CLC/LicensingService");
            config.Save(file);
        }

        [Fact]
        public void StoppedOrRefusingServiceMeansNotLicensed()
        {
            Assert.StartsWith("net.tcp://127.0.0.1:", Evvedor.Common.Service.EndpointSettings.ClientEndPointAddress);
            Assert.False(LicensingInformation.IsLicensed("Feature", "1.0"));
            Assert.Empty(LicensingInformation.GetAllLicenses());

            var log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseService.log");
            // The log is deleted first so the final assertion sees only this run's entries.
            File.Delete(log);
            CompositionRoot.Initialize(new Container());
            var host = new LicenseServiceHost();
            host.StartServiceEndPoint();
            try
            {
                Assert.False(LicensingInformation.IsLicensed("Feature", "1.0"));
                Assert.Empty(LicensingInformation.GetAllLicenses());
                Assert.Null(LicensingInformation.GetFeatureLicenses(new List<string> { "Feature#1.0" }));
            }
            finally
            {
                host.OnServiceStop();
            }
            // The same proxy reached the service once it ran, which refused the unsigned caller.
            Assert.Contains("Assembly validation failed", File.ReadAllText(log));
        }
    }
}
