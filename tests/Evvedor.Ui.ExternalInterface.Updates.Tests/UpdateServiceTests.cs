/*
 * Runs the product update manager against a local update server that serves a JSON file, checking
 * updates, notifications, scheduler failures, proxy settings and the error codes for bad data and
 * a stopped server. The static constructor picks one free port and writes the whole config file
 * with it before any test runs. Each test instance then writes a fresh updates file and starts a
 * server on that port; Dispose stops the server and deletes the file.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Service;
using Evvedor.Ui.ExternalInterface.ApiBase;
using Evvedor.Ui.ExternalInterface.Updates.Models;
using ProductUpdateService;
using Xunit;

namespace Evvedor.Ui.ExternalInterface.Updates.Tests
{
    /// <summary>
    /// 029's ProductUpdateManager (on 024's ApiBase) against the update-service stand-in, on a free loopback
    /// port written into this assembly's config (the setting ApiBase reads) before anything reads it.
    /// </summary>
    public class UpdateServiceTests : IDisposable
    {
        /// <summary>
        /// A new temporary file per test instance, so a test can overwrite it without affecting
        /// others.
        /// </summary>
        private readonly string updatesFile = Path.GetTempFileName();
        private readonly ProductUpdateServer server;

        static UpdateServiceTests()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            // The port is static, so every test's server and the config setting the manager reads
            // use the same port.
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            // Overwrites the config file completely, so this one appSettings key is all it
            // contains.
            File.WriteAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile,
                $"<configuration><appSettings><add key=\"JalberioProductUpdateServicePortNumber\" value=\"{Port}\" /></appSettings></configuration>");
        }

        public UpdateServiceTests()
        {
            // Two products: Tool offers versions 1.0 and 2.1 and has one deactivation
            // notification; Other is flagged as a scheduler failure with code 1210.
            File.WriteAllText(updatesFile, "[{\"baseProductName\":\"Tool\",\"baseProductDisplayName\":\"The Tool\",\"availableUpdates\":[" +
                "{\"updateVersion\":\"1.0\"},{\"updateVersion\":\"2.1\"}],\"notifications\":[{\"action\":\"Deactivation\",\"activationId\":\"A1\"}]}," +
                "{\"baseProductName\":\"Other\",\"isSchedulerFailed\":true,\"failureErrorCode\":\"1210\"}]");
            server = new ProductUpdateServer(updatesFile, Port);
            server.Start();
        }

        private static int Port { get; }

        public void Dispose()
        {
            server.Dispose();
            File.Delete(updatesFile);
        }

        [Fact]
        public void SubscribedProductsAreListedWithNewerUpdatesAndNotifications()
        {
            var manager = new ProductUpdateManager();
            // Tool is subscribed at 1.5, so of its two updates only 2.1 is newer, and the
            // assertion expects exactly that one listed.
            manager.SubscribeSM(new SubscribeSM { baseProductName = "Tool", baseProductVersion = "1.5" });
            manager.SubscribeSM(new SubscribeSM { baseProductName = "Other", baseProductVersion = "1.0" });

            var products = manager.GetAllProductUpdates();
            // Only Tool has notifications, so exactly one product is returned.
            var notified = Assert.Single(manager.GetProductNotificationOnline(new ProxyCredentials(), "SYS1"));

            Assert.Equal("2.1", Assert.Single(products.Single(p => p.BaseProductName == "Tool").AvailableUpdates).UpdateVersion);
            Assert.Equal("A1", Assert.Single(notified.LicenseNotifications).ActivationId);
            // The scheduler check is expected to be true here, while Other is flagged failed, and
            // the failed list holds only that product.
            Assert.True(manager.CheckSchedulerStatus());
            Assert.Equal("1210", Assert.Single(manager.GetSchedulerFailedProducts()).FailureErrorCode);
        }

        [Fact]
        public void ProxiesAndConnectionOptionsAreKept()
        {
            var manager = new ProductUpdateManager();
            manager.SetProxyDetails(new ProxySettingRequest { IsManual = true, ProxyHostUrl = "127.0.0.1", ProxyPortNo = "8080" });
            // Saving an empty connection request must leave the proxy just set intact, as the
            // read-back shows.
            manager.SaveConnections(new SaveConnectionOptionsRequest());

            var proxy = manager.GetProxyDetails();
            Assert.True(proxy.IsManual);
            Assert.Equal("8080", proxy.ProxyPortNo);
        }

        [Fact]
        public void ServerErrorGivesItsResponseCode()
        {
            var manager = new ProductUpdateManager();
            manager.SubscribeSM(new SubscribeSM { baseProductName = "Tool", baseProductVersion = "1.0" });
            // The file is overwritten after the server started, and the bad content must reach the
            // manager as ServerError, so the server reads the file at request time.
            File.WriteAllText(updatesFile, "not json");

            var error = Assert.Throws<ApiException>(() => manager.GetAllProductUpdates());
            Assert.Equal((int)ServerMessageCodes.CLCResponseCodes.ServerError, error.ErrorCode);
        }

        [Fact]
        public void StoppedServiceGivesServerDownCode()
        {
            // The server is stopped before the call, and Dispose disposes it a second time after
            // the test; with nothing listening, the manager reports ServerDownCode.
            server.Dispose();

            var error = Assert.Throws<ApiException>(() => new ProductUpdateManager().GetProxyDetails());
            Assert.Equal((int)ServerMessageCodes.CLCResponseCodes.ServerDownCode, error.ErrorCode);
        }
    }
}
