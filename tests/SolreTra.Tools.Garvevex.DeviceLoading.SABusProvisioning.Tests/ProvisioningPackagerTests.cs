/*
 * Builds a package store with one device image package, loads a CAF against it, and has
 * ProvisioningPackager collect images for the CAF's bus devices and write them into a buffer. The
 * partitions are then read back as "name=content" strings. Licences gives the same answer to every
 * check, so the two tests differ only in whether the image's licence requirement is met.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.Extensions.Logging.Abstractions;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.DeviceLoading.SABusProvisioning;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Packaging.Licensing;
using SolreTra.Tools.SmartEquipment.SEPack;
using Xunit;
using static BundleWriter;

public class ProvisioningPackagerTests
{
    class Licences : ILicenseSource
    {
        public LicenseQueryStatus Answer;
        /// <summary>
        /// Every requirement gets the configured answer, whatever it asks for.
        /// </summary>
        public LicenseQueryStatus CheckLicense(LicenseRequirement license) => Answer;
        public IEnumerable<LicenseQueryResult> GetAllLicenses() => Enumerable.Empty<LicenseQueryResult>();
    }

    // Packs the sensor/actuator bus devices of the CAF; the image package of the bus device is licensed for "download".
    static List<string> Pack(LicenseQueryStatus answer)
    {
        // The store is disposed only after the reader has read all partitions.
        using (var packages = new Packages())
        {
            // The images directory lists build 2 and holds file "2", whose content is the text the
            // licensed test expects to read back.
            packages.Add("ns8000-image", BundleWriter.Directory("",
                File(".identifier", "*domain=control\n*type=device-image\n*model=NS8000\n*image-version=2.1\n*device-version=10"),
                File(".timestamp", "637000000000000000"), File(".version", "3.0"), File(".license", "download = \"APLT\" @ \"3.0\";"),
                BundleWriter.Directory("images", File(".feature", "device-images"), File(".builds", "2=2.1.0"), File("2", "NS8000 main code"))));
            var pm = packages.Load();
            var caf = new Caf(new MemoryStream(Encoding.UTF8.GetBytes(Packages.CafXml)), pm);

            var packager = new ProvisioningPackager(new ControlDataCache(pm, NullLoggerFactory.Instance), new Licences { Answer = answer }, NullLoggerFactory.Instance);
            packager.AddFromCaf(caf);
            var buffer = ProvisioningPackager.CreateBuffer();
            // Writes the package for model "FEC2611" into the buffer made by CreateBuffer.
            packager.WritePackage("FEC2611", buffer);

            var reader = new SEPackReader(buffer);
            // Each partition is read to the end and prefixed with its name and "=".
            return reader.PartitionNames.Select(n => n + "=" + new StreamReader(reader.OpenPartition(n)).ReadToEnd()).ToList();
        }
    }

    [Fact]
    public void PacksTheImagesOfTheBusDevicesOfACaf()
    {
        // When licensed, the single partition is the image itself, named after the model and
        // holding the image file's content.
        var partition = Assert.Single(Pack(LicenseQueryStatus.Licensed));
        Assert.StartsWith("NS8000", partition);
        Assert.EndsWith("=NS8000 main code", partition);
    }

    [Fact]
    public void AnImageTheLicenceSourceRefusesStaysOut()
    {
        // When refused, one partition is still written, but it is not the image.
        var partition = Assert.Single(Pack(LicenseQueryStatus.NotRecognized));
        Assert.StartsWith("dummyDevice", partition);
    }
}
