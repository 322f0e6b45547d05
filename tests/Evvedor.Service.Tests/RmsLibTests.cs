/*
 * Provides a fixture that gives each test its own temporary data folder and builds licence
 * managers over an XML store in it, then tests registration, lookup and unregistering directly on
 * the manager. Every NewRmsLib call opens the same folder, so a test can create several managers
 * and check that state survives between them. Dispose deletes the folder recursively with
 * everything the store wrote.
 */
using System;
using System.IO;
using System.Linq;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.Constants.Exceptions;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;
using Evvedor.Service.RmsLicenseManager;
using Microsoft.Extensions.Logging.Abstractions;
using Xunit;

namespace Evvedor.Service.Tests
{
    /// <summary>A licence manager on a store in a fresh temporary folder.</summary>
    public abstract class RmsLibFixture : IDisposable
    {
        /// <summary>
        /// The fresh GUID in the folder name gives each fixture instance, and so each test, a
        /// separate folder.
        /// </summary>
        private readonly string _dataPath = Path.Combine(Path.GetTempPath(), "evvsvc-" + Guid.NewGuid().ToString("N"));
        private readonly ApplicationSettings _settings;

        protected RmsLibFixture()
        {
            // Creating the Svc subfolder also creates the root folder that Dispose later deletes.
            Directory.CreateDirectory(Path.Combine(_dataPath, "Svc"));
            _settings = new ApplicationSettings(_dataPath, null, null, null, null, null, false, null);
        }

        public void Dispose() => Directory.Delete(_dataPath, true);

        protected RmsLib NewRmsLib() => new RmsLib(new XmlDataAccess(_settings, NullLoggerFactory.Instance), _settings, NullLoggerFactory.Instance);
    }

    public class RmsLibTests : RmsLibFixture
    {
        /// <summary>
        /// The arguments are positional: the second is the feature name and the fifth the optional
        /// grace licence. The device id dev-1 and feature version 1.0 are fixed, matching the
        /// requests the tests send.
        /// </summary>
        private static FeatureRegisterRequest Register(string name, string graceLicense = null) =>
            new FeatureRegisterRequest("dev-1", name, "1.0", "Feature " + name, graceLicense, false, "Building Manager", "Suite", "1.0", null, 0, null, null);

        [Fact]
        public void GetFeatureInfo_reports_a_registered_feature_as_not_licensed()
        {
            var rms = NewRmsLib();
            // InitializeRms and CleanupRmsResource bracket only this test; the other tests call
            // the manager without them.
            rms.InitializeRms();
            rms.RegisterFeature(Register("BMS"));

            var info = rms.GetFeatureInfo(new GetFeatureInfoRequest("dev-1", new[] { new Feature { Name = "BMS", Version = "1.0" } })).Single();

            Assert.Equal("Failed", info.Status);
            // A feature that was never licensed has no expiry, reported as an empty string rather
            // than null.
            Assert.Equal(string.Empty, info.ExpiredOn);
            rms.CleanupRmsResource();
        }

        [Fact]
        public void A_grace_licence_that_does_not_decode_is_refused_and_not_stored()
        {
            var rms = NewRmsLib();

            // Registration throws on the grace licence text, and the empty list afterwards shows
            // the feature was not stored either.
            Assert.Throws<RegisterFeatureException>(() => rms.RegisterFeature(Register("BMS", "AID=0123456789abcdef0123456789abcdef0123#not a licence")));
            Assert.Empty(rms.GetAllLicenses());
        }

        [Fact]
        public void The_licence_store_keeps_registered_features_across_a_restart()
        {
            // Three separate managers share one folder: the third must load what the first two
            // saved.
            NewRmsLib().RegisterFeature(Register("BMS"));
            NewRmsLib().RegisterFeature(Register("HVAC"));

            var licenses = NewRmsLib().GetAllLicenses().ToList();

            Assert.Equal(new[] { "BMS", "HVAC" }, licenses.Select(l => l.FeatureName).OrderBy(n => n));
            Assert.All(licenses, l => Assert.Equal("NotLicensed", l.Status));
        }

        [Fact]
        public void UnregisterFeature_reports_an_unknown_feature()
        {
            var unknown = NewRmsLib().UnregisterFeature(new FeatureUnregisterRequest("dev-1", "BMS", "1.0", "Suite", "1.0"));

            Assert.Equal(Constants.Enum.FeatureUnregisterStatus.DoesNotExist, unknown.FeatureUnregisterStatus);
        }
    }
}
