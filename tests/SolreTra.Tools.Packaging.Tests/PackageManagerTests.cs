/*
 * Tests PackageManager on a temporary folder holding a Packages directory and a Package
 * Certificates directory. Each test writes bundles made with BundleWriter and public certificates
 * into the folder, then loads certificates and packages through LoadFolder. Only a package signed
 * by a key whose certificate sits in the certificate folder can be found. Its feature's licence
 * expression is then evaluated against TableLicenseSource, which records each feature name asked
 * about. Another test covers UniqueIdentifier equality when a key's values come in another order.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Dir = System.IO.Directory;
using System.Linq;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Packaging.Licensing;
using Xunit;
using static BundleWriter;

public class PackageManagerTests : IDisposable
{
    /// <summary>
    /// xUnit makes a new instance per test, so each test gets its own folder, created in the
    /// constructor and removed in Dispose.
    /// </summary>
    readonly string root = Path.Combine(Path.GetTempPath(), "pkgtest-" + Guid.NewGuid().ToString("N"));
    string Packages => Path.Combine(root, "Packages");
    string Certificates => Path.Combine(root, "Package Certificates");

    // Answers from a table, as the APLT's licence source does, and keeps what it was asked.
    class TableLicenseSource : ILicenseSource
    {
        public Dictionary<string, LicenseQueryStatus> Table = new Dictionary<string, LicenseQueryStatus>();
        public List<string> Asked = new List<string>();
        public LicenseQueryStatus CheckLicense(LicenseRequirement license)
        {
            Asked.Add(license.FeatureName);
            // Names missing from the table answer NotRecognized.
            return Table.TryGetValue(license.FeatureName, out var status) ? status : LicenseQueryStatus.NotRecognized;
        }
        public IEnumerable<LicenseQueryResult> GetAllLicenses() => Enumerable.Empty<LicenseQueryResult>();
    }

    public PackageManagerTests()
    {
        Dir.CreateDirectory(Packages);
        Dir.CreateDirectory(Certificates);
    }

    /// <summary>
    /// Deletes the whole folder tree recursively, including the written bundles and certificates.
    /// </summary>
    public void Dispose() => Dir.Delete(root, true);

    /// <summary>
    /// Builds a package with identifier, timestamp and version 3.0, plus a download folder whose
    /// licence line offers two alternatives separated by "|".
    /// </summary>
    static byte[] Package(string id, ICertificate signer) =>
        Write(BundleWriter.Directory("",
                File(".identifier", "*product=" + id), File(".timestamp", "637000000000000000"), File(".version", "3.0"),
                BundleWriter.Directory("download",
                    File(".feature", "Download"),
                    File(".license", "download = \"APLT\" @ \"3.0\" | \"APLT Pro\" @ \"3.0\";"))),
            CompressionMethod.Deflate, signer);

    PackageManager LoadFolder()
    {
        var manager = new PackageManager();
        manager.LoadCertificatesFromDirectory(Certificates);
        manager.LoadPackagesFromDirectory(Packages);
        return manager;
    }

    [Fact]
    public void FindsTrustedPackagesAndAsksTheLicenceSourceAboutTheirFeatures()
    {
        var signer = RsaCertificate.Generate("Controller Tools");
        using (var file = System.IO.File.Create(Path.Combine(Certificates, "controller-tools.public.cert"))) signer.Export(file, false);
        // Trust comes from the certificate file written just above.
        System.IO.File.WriteAllBytes(Path.Combine(Packages, "good.bundle"), Package("good", signer));
        // Signed by a new key with the same name, so it must still be refused: trust follows the
        // key, not the name.
        System.IO.File.WriteAllBytes(Path.Combine(Packages, "bad.bundle"), Package("bad", RsaCertificate.Generate("Controller Tools")));

        var manager = LoadFolder();

        // Looked up by version, feature name and identifier, matching the package's .version,
        // .feature and .identifier files.
        var feature = manager.GetLatestFeatureByIdentifier("3.0", "Download", UniqueIdentifier.Parse("*product=good"));
        Assert.NotNull(feature);
        // Only the good package is listed under version 3.0; the bad one was dropped at load.
        Assert.Single(manager.Packages["3.0"]);
        Assert.Null(manager.GetLatestFeatureByIdentifier("3.0", "Download", UniqueIdentifier.Parse("*product=bad")));

        var licences = new TableLicenseSource();
        // With an empty table both names answer NotRecognized, so the result is Unlicensed, and
        // both alternatives were asked in the order written.
        Assert.Equal(LicenseState.Unlicensed, feature.Capabilities.CheckCapability("download", licences, false).Result);
        Assert.Equal(new[] { "APLT", "APLT Pro" }, licences.Asked);

        // One alternative answering OK is enough for Licensed.
        licences.Table["APLT Pro"] = LicenseQueryStatus.OK;
        Assert.Equal(LicenseState.Licensed, feature.Capabilities.CheckCapability("download", licences, false).Result);
        // LostLicense counts as not licensed.
        licences.Table["APLT Pro"] = LicenseQueryStatus.LostLicense;
        Assert.Equal(LicenseState.Unlicensed, feature.Capabilities.CheckCapability("download", licences, false).Result);
    }

    [Fact]
    public void IdentifiersWhoseKeyHasItsValuesInAnotherOrderAreOneKey()
    {
        // The second line's key has two values, given here as win then linux and below as linux
        // then win.
        var identifiers = new HashSet<UniqueIdentifier>(new UniqueIdentifierEqualityComparer()) { UniqueIdentifier.Parse("*product=good\n*os=win\n*os=linux") };
        Assert.Contains(UniqueIdentifier.Parse("*product=good\n*os=linux\n*os=win"), identifiers);
    }

    [Fact]
    public void PackagesWithoutTheirCertificateStayUnusable()
    {
        System.IO.File.WriteAllBytes(Path.Combine(Packages, "good.bundle"), Package("good", RsaCertificate.Generate("Controller Tools")));
        var manager = LoadFolder();
        // With no certificate loaded, no version holds any package.
        Assert.Empty(manager.Packages.Versions.SelectMany(v => manager.Packages[v]));
    }
}
