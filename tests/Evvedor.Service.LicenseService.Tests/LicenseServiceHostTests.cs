using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Threading;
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
        private static void UseFreePort(string file = null)
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            file = file ?? AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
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

        [Fact]
        public void Service_started_by_mono_service_logs_its_failed_Thales_check()
        {
            // Started as the README starts it, from the service's files beside this test (its hidden form needs the X display of xvfb-run).
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            UseFreePort(Path.Combine(dir, "Evvedor.Service.LicenseService.exe.config"));
            var log = Path.Combine(dir, "LicenseService.log");
            var logged = File.Exists(log) ? File.ReadAllText(log).Length : 0;
            Func<string> written = () => File.Exists(log) ? File.ReadAllText(log).Substring(logged) : "";
            var lockFile = Path.Combine(Path.GetTempPath(), "clc-" + Guid.NewGuid().ToString("N") + ".lock");
            using (var service = Process.Start(new ProcessStartInfo("mono-service", "--debug -l:" + lockFile + " Evvedor.Service.LicenseService.exe") { WorkingDirectory = dir, UseShellExecute = false }))
            {
                try
                {
                    var limit = DateTime.Now.AddMinutes(5);
                    while (!written().Contains("Thales") && !service.HasExited && DateTime.Now < limit) Thread.Sleep(200);
                    Assert.Contains("LicenseService Thales assembly validation failed.", written());
                }
                finally
                {
                    if (!service.HasExited) service.Kill();
                    File.Delete(lockFile);
                }
            }
        }
    }
}
