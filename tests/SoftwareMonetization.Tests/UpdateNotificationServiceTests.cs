/*
 * Runs the update-notification client against a local update server that serves a JSON file of
 * products and their available updates. It reserves a free loopback port and points the client's
 * static base address at it. It then checks that the newest update is found, that listing returns
 * the product, and that unsubscribing removes it so a second unsubscribe fails.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using ProductUpdateService;
using Xunit;

namespace SoftwareMonetization.Tests
{
    /// <summary>
    /// 070's update queries against the update-service stand-in on a free loopback port.
    /// </summary>
    public class UpdateNotificationServiceTests
    {
        [Fact]
        public void SubscribesFindsNewestUpdateAndUnsubscribes()
        {
            var updates = Path.GetTempFileName();
            // Versions 2.10, 1.0 and 2.9 are listed out of order, and 2.10 is expected as newest,
            // so versions are compared by number, not as text; the count of two below matches the
            // updates above the queried 1.5.
            File.WriteAllText(updates, "[{\"baseProductName\":\"Tool\",\"baseProductDisplayName\":\"The Tool\",\"availableUpdates\":[" +
                "{\"updateVersion\":\"2.10\",\"downloadSize\":10},{\"updateVersion\":\"1.0\"},{\"updateVersion\":\"2.9\"}]}]");
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            UpdateNotificationService.Client.BaseAddress = new Uri($"http://127.0.0.1:{port}/api/v1/");
            using (var server = new ProductUpdateServer(updates, port))
            {
                server.Start();

                var update = UpdateNotificationService.GetProductUpdate("Tool", "1.5");
                Assert.Equal("2.10", update["updateVersion"]);
                Assert.Equal("The Tool", update["baseProductDisplayName"]);
                Assert.Equal(2, Assert.Single(UpdateNotificationService.GetAllUpdates()).AvailableUpdates.Count);

                var subscription = new Subscription { BaseProductName = "Tool", BaseProductVersion = "1.5" };
                Assert.True(UpdateNotificationService.Unsubscribe(subscription).IsSuccessStatusCode);
                Assert.Empty(UpdateNotificationService.GetAllUpdates());
                Assert.False(UpdateNotificationService.Unsubscribe(subscription).IsSuccessStatusCode);
            }
            File.Delete(updates);
        }
    }
}
