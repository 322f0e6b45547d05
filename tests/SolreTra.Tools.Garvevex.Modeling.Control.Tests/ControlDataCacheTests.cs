/*
 * Builds a signed package on disk in a unique temp folder, loads it through a PackageManager, and
 * queries a ControlDataCache for the device info it carries. The package identifies model FEC2611
 * at version 10, declares a download licence, and holds an info.xml supplied by each test. The
 * signer's public certificate is exported beside it and loaded before the package. The tests check
 * version matching, push file limits, a licence check against a source that recognizes nothing,
 * and the download modes implied by an info without a Push section. The whole folder is deleted on
 * dispose.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Extensions.Logging.Abstractions;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Packaging.Licensing;
using Xunit;
using static BundleWriter;

public class ControlDataCacheTests : IDisposable
{
    /// <summary>
    /// A GUID keeps test instances from sharing a folder. Dispose removes the folder recursively.
    /// </summary>
    readonly string root = Path.Combine(Path.GetTempPath(), "cdc-" + Guid.NewGuid().ToString("N"));

    public void Dispose() => System.IO.Directory.Delete(root, true);

    /// <summary>
    /// Reports every licence as NotRecognized and lists none, so the download capability checked
    /// below must come out Unlicensed.
    /// </summary>
    class RefusingLicenseSource : ILicenseSource
    {
        public LicenseQueryStatus CheckLicense(LicenseRequirement license) => LicenseQueryStatus.NotRecognized;
        public IEnumerable<LicenseQueryResult> GetAllLicenses() => Enumerable.Empty<LicenseQueryResult>();
    }

    ControlDataCache Cache(string info)
    {
        // A new signer is made on each call. Both directories must exist before the certificate
        // and the bundle are written into them.
        var signer = RsaCertificate.Generate("Controller Tools");
        System.IO.Directory.CreateDirectory(Path.Combine(root, "Packages"));
        System.IO.Directory.CreateDirectory(Path.Combine(root, "Certificates"));
        using (var file = System.IO.File.Create(Path.Combine(root, "Certificates", "tools.public.cert"))) signer.Export(file, false);
        // The bundle root holds the identifier, timestamp, version and licence files. The info
        // directory is marked with the device-info feature and holds the test's info.xml. The
        // bundle is deflated and signed with the key whose certificate was just exported.
        System.IO.File.WriteAllBytes(Path.Combine(root, "Packages", "fec.bundle"), Write(BundleWriter.Directory("",
                File(".identifier", "*domain=control\n*type=device\n*model=FEC2611\n*device-version=10\n*device-family=65\n*device-type=FEC"),
                File(".timestamp", "637000000000000000"), File(".version", "3.0"),
                File(".license", "download = \"APLT\" @ \"3.0\";"),
                BundleWriter.Directory("info",
                    File(".feature", "device-info"),
                    File("info.xml", info))),
            CompressionMethod.Deflate, signer));
        var manager = new PackageManager();
        // Certificates are loaded before packages, so they are already present when the signed
        // bundle is loaded.
        manager.LoadCertificatesFromDirectory(Path.Combine(root, "Certificates"));
        manager.LoadPackagesFromDirectory(Path.Combine(root, "Packages"));
        return new ControlDataCache(manager, NullLoggerFactory.Instance);
    }

    [Fact]
    public void FindsTheDeviceInfoOfAModelAtItsVersionAndKeepsItsLicenceCheck()
    {
        // TransferToDeviceType 1 must come out as background download, and the limit attribute on
        // file 3 becomes its FileSizeLimit of 4096.
        var cache = Cache("<DeviceInfo><TransferToDeviceType>1</TransferToDeviceType><Push><File id='3' limit='4096'/></Push></DeviceInfo>");

        var info = cache.GetLatestDeviceInfoAtVersion(new DeviceIdentifier("FEC2611", 10));

        Assert.NotNull(info);
        Assert.True(info.UseBackgroundDownload);
        Assert.Equal(4096, info.PushFiles[3].FileSizeLimit);
        // No package exists at version 11, so the versioned lookup returns null. The unversioned
        // lookup returns the very instance found at version 10.
        Assert.Null(cache.GetLatestDeviceInfoAtVersion(new DeviceIdentifier("FEC2611", 11)));
        Assert.Same(info, cache.GetLatestDeviceInfoWithoutVersion("FEC2611"));
        Assert.Equal(LicenseState.Unlicensed, info.CheckCapability("download", new RefusingLicenseSource()).Result);
    }

    [Fact]
    public void ADeviceInfoWithATransferTypeButNoPushSectionIsIncomplete()
    {
        // TransferToDeviceType 0 selects the legacy fixed-files download. With no Push section,
        // both the download and the pull information are flagged incomplete.
        var info = Cache("<DeviceInfo><TransferToDeviceType>0</TransferToDeviceType></DeviceInfo>").GetLatestDeviceInfoWithoutVersion("FEC2611");

        Assert.True(info.UseLegacyFixedFilesDownload);
        Assert.True(info.IncompleteDownloadInformation);
        Assert.True(info.IncompletePullInformation);
    }
}
