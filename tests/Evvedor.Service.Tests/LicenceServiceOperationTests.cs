/*
 * Checks the licence manager through its request and response contracts. Each test builds managers
 * over the fixture's temporary store folder, so separate NewRmsLib calls within one test share
 * what earlier calls saved, while different tests start empty. Failures are checked by exception
 * type and, where the manager attaches one, by the message code on the exception. Online
 * activation is tried twice: once with no connection option saved, and once after saving an option
 * that points at a loopback port with nothing listening.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Evvedor.Common.Dto.Common.Exceptions;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.RmsLicenseManager;
using Microsoft.Extensions.Logging.Abstractions;
using Xunit;

namespace Evvedor.Service.Tests
{
    /// <summary>The licence manager's operations that the licence service (012) calls, on its contracts.</summary>
    public class LicenceServiceOperationTests : RmsLibFixture
    {
        [Fact]
        public void IsLicensed_answers_not_licensed()
        {
            // Nothing has been registered in this fresh store, so the assertion only rules out
            // Licensed rather than pinning one status value.
            var response = NewRmsLib().IsLicensed(new LicenseStatusRequest { FeatureName = "BMS", FeatureVersion = "1.0" });
            Assert.NotEqual(LicensedStatus.Licensed, response.LicenseStatus);
        }

        [Fact]
        public void Registered_feature_is_listed_and_reported_failed_on_the_contracts()
        {
            var rms = NewRmsLib();
            // In an empty store the first registered feature gets id 1, checked below, and the
            // following calls see it because they run on the same manager.
            var registered = rms.RegisterFeature(new FeatureRegisterRequest { FeatureName = "BMS", FeatureVersion = "1.0", ProductDisplayName = "Building Manager", BaseProductName = "Suite", BaseProductVersion = "1.0" });

            // Single also proves that one registration stored exactly one licence; ToContract maps
            // each stored entry to the list item the service returns.
            var listed = rms.GetAllLicenses().Select(RmsLib.ToContract<LicenseListItem>).Single();
            var info = rms.GetFeatureInfo(new GetFeatureInfoRequest { Features = new[] { new Feature { Name = "BMS", Version = "1.0" } } }).Single();
            // Unregistering comes last so that the list and info calls above still find the
            // feature; Remove is the status for a feature that existed.
            var unregistered = rms.UnregisterFeature(new FeatureUnregisterRequest { FeatureName = "BMS", FeatureVersion = "1.0", BaseProductName = "Suite", BaseProductVersion = "1.0" });

            Assert.Equal(1, registered.NewlyAddedFeatureId);
            Assert.Equal("NotLicensed", listed.Status);
            Assert.Equal("Failed", info.Status);
            Assert.Equal((int)Constants.Enum.FeatureUnregisterStatus.Remove, unregistered.FeatureUnregisterStatus);
        }

        [Fact]
        public void Proxy_settings_are_read_back_as_set()
        {
            // Set and get run on two different managers, so the read-back shows the proxy settings
            // were persisted in the store folder and not only held in memory.
            NewRmsLib().SetProxyDetails(new ProxySettingRequest { IsManual = true, ProxyHostUrl = "127.0.0.1", ProxyPortNo = "3128" });
            var proxy = NewRmsLib().GetProxyDetails();
            Assert.True(proxy.IsManual);
            Assert.Equal("127.0.0.1", proxy.ProxyHostUrl);
            Assert.Equal("3128", proxy.ProxyPortNo);
        }

        [Fact]
        public void Machine_tag_is_refused_until_set_and_then_kept_with_its_stamp()
        {
            // Before any tag has been set, reading one throws instead of returning an empty tag.
            Assert.Throws<MachineTagException>(() => NewRmsLib().GetMachineTag(new GetMachineTagRequest()));

            var set = NewRmsLib().SetMachineTag(new SetMachineTagRequest { MachineTag = "Plant room 2" });
            var tag = NewRmsLib().GetMachineTag(new GetMachineTagRequest());

            Assert.Equal("Plant room 2", tag.MachineTag);
            // The stamp returned on save equals the one read back, so reading returns the stored
            // stamp rather than making a new one.
            Assert.Equal(set.UtcStamp, tag.UtcStamp);
            // SystemId is checked only for its form: four groups of four upper-case hex digits
            // separated by single spaces.
            Assert.Matches("^[0-9A-F]{4} [0-9A-F]{4} [0-9A-F]{4} [0-9A-F]{4}$", tag.SystemId);
        }

        [Fact]
        public void Online_activation_fails_when_no_licensing_server_answers()
        {
            var rms = NewRmsLib();
            var request = new ActivateRequest { ProductKey = "0123abcd-0123-abcd-0123-0123456789ab" };
            // No connection option has been saved yet, so activation has no server to call and
            // fails with the connection exception.
            Assert.Throws<ApiConnectionException>(() => rms.ActivateLicense(request));

            // Binding to port 0 lets the OS choose a free port; stopping the listener releases it,
            // so the URL below names a loopback port that nothing is expected to answer on.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var environment = "{\"guid\":\"env-1\",\"displayname\":\"Local\",\"apiurl\":\"http://127.0.0.1:" + port + "/swm\"}";
            // The environment JSON is stored as UTF-8 bytes and marked current, which makes it the
            // option activation uses.
            rms.BatchSaveOnlineLicensingOptions(new SaveConnectionOptionsRequest { ConnectionOptionData = new[] { new ConnectionOptionData { Guid = "env-1", IsCurrent = true, ConnectionData = Encoding.UTF8.GetBytes(environment) } } });

            // Reading the current option back confirms the save took effect before the second
            // activation attempt.
            Assert.Equal("Local", rms.GetOnlineLicensingOptions(new GetConnectionOptionRequest { IsCurrent = true }).Single().DisplayName);
            var failure = Assert.Throws<ApiConnectionException>(() => rms.ActivateLicense(request));
            // Now that an address exists but the connection is refused, the failure carries the
            // no-internet code instead of the earlier plain connection failure.
            Assert.Equal((int)Common.Service.ServerMessageCodes.CLCResponseCodes.CLC_NO_INTERNET_ERROR, failure.CLCMessage.MessageCode);
        }

        [Fact]
        public void Offline_activation_content_that_does_not_decode_is_refused()
        {
            Assert.Throws<ActivateLicenseException>(() => NewRmsLib().ActivateLicenseOffline(new ActivateOfflineRequest { ActivationContent = "not a licence" }));
        }

        [Fact]
        public void Grace_cannot_start_for_a_feature_without_a_grace_licence()
        {
            var rms = NewRmsLib();
            rms.RegisterFeature(new FeatureRegisterRequest { FeatureName = "BMS", FeatureVersion = "1.0", BaseProductName = "Suite", BaseProductVersion = "1.0" });
            // The feature was registered without a grace licence, so starting grace fails and the
            // exception carries the grace-mismatch code.
            var failure = Assert.Throws<ActivateLicenseException>(() => rms.StartGraceLicense(new StartGraceRequest { FeatureName = "BMS", FeatureVersion = "1.0" }));
            Assert.Equal((int)Common.Service.ServerMessageCodes.CLCResponseCodes.CLC_START_GRACE_MISMATCH, failure.CLCMessage.MessageCode);
        }

        [Fact]
        public void Deactivating_an_unknown_activation_is_refused()
        {
            Assert.Throws<LicenseRevocationException>(() => NewRmsLib().DeactivateLicense(new DeactivateRequest { ActivationId = "0123abcd-0123-abcd-0123-0123456789ab" }));
        }
    }
}
