/*
 * Drives the package Importer against zip packages built on the fly, with the three destination
 * folders it reads from the registry redirected into a temporary root. The static constructor sets
 * MONO_REGISTRY_PATH and the registry values before any test runs. Package writes a zip with an
 * optional meta.xml plus extra entries whose content is their own name, and Import runs one import
 * and fails the test on any reported exception. The tests check where packages and bundles land,
 * which timestamped copy is kept, and that a meta.xml without a build number is rejected.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;
using Microsoft.Win32;
using Xunit;

namespace PackageImporter.Tests
{
    /// <summary>
    /// The Importer, as the WPF Controller drives it, with the package folders it reads from the
    /// registry pointed at temporary folders (Mono keeps its registry under MONO_REGISTRY_PATH).
    /// </summary>
    public class ImporterTests
    {
        static readonly string Root = Path.Combine(Path.GetTempPath(), "importer_" + Guid.NewGuid().ToString("N"));
        static readonly string Fcp = Path.Combine(Root, "fcp"), Rmp = Path.Combine(Root, "rmp"), Bundles = Path.Combine(Root, "bundles");

        static ImporterTests()
        {
            // It is set before the Registry writes below so that they land in the temporary store
            // rather than the default one.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"));
            Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Dranotra Controls\Garvevex\FieldControllerPackages", "PackagesPath", Fcp);
            Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Dranotra Controls\CCTRMP", "RMPPackagePath", Rmp);
            Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Dranotra Controls\Garvevex\ToolsBundles", "BundlesPath", Bundles);
        }

        static string Package(string name, string meta, params string[] entries)
        {
            var file = Path.Combine(Root, "in_" + Guid.NewGuid().ToString("N"), name);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            using (var zip = ZipFile.Open(file, ZipArchiveMode.Create))
            {
                if (meta != null)
                    using (var writer = new StreamWriter(zip.CreateEntry("meta.xml").Open(), Encoding.UTF8))
                        writer.Write(meta);
                // Each extra entry's text is its own path, so a test can tell from a copied file
                // which entry it came from.
                foreach (var entry in entries)
                    using (var writer = new StreamWriter(zip.CreateEntry(entry).Open()))
                        writer.Write(entry);
            }
            return file;
        }

        static void Import(string file)
        {
            var importer = new Importer(file, new Log());
            Exception failure = null;
            // Failures reported through the Exception event are kept and asserted null after
            // ImportPackage returns.
            importer.Exception += (s, e) => failure = e.Exception;
            importer.Finished += (s, e) => { };
            importer.ImportPackage();
            Assert.Null(failure);
        }

        [Fact]
        public void ReleaseModePackageGoesToReleaseModeFolderAndBundlesToBundleFolder()
        {
            var file = Package("rm_201901010000000001.jcpkg", "<Package><Name>rm</Name><BuildNumber>1.2.3.4</BuildNumber><Type>ReleaseMode</Type></Package>", "tools/tools-12.bundle");
            Import(file);
            // The .jcpkg arrives as a .zip of the same base name in the folder its meta Type
            // selects, while the bundle entry is copied flat into the bundle folder under its file
            // name alone.
            Assert.True(File.Exists(Path.Combine(Rmp, "rm_201901010000000001.zip")));
            Assert.False(File.Exists(Path.Combine(Fcp, "rm_201901010000000001.zip")));
            Assert.Equal("tools/tools-12.bundle", File.ReadAllText(Path.Combine(Bundles, "tools-12.bundle")));
        }

        [Fact]
        public void OlderTimestampedCopyIsReplacedAndNewerOneKept()
        {
            const string meta = "<Package><Name>fc</Name><BuildNumber>1.0.0.0</BuildNumber><Type>FieldController</Type></Package>";
            Directory.CreateDirectory(Fcp);
            File.WriteAllText(Path.Combine(Fcp, "fc_201901010000000001.zip"), "old");
            // The 18-digit suffix orders the copies: importing ...0002 over ...0001 replaces the
            // older copy, but ...0003 is not written while ...0009 is present.
            Import(Package("fc_201901010000000002.jcpkg", meta));
            Assert.False(File.Exists(Path.Combine(Fcp, "fc_201901010000000001.zip")));
            Assert.True(File.Exists(Path.Combine(Fcp, "fc_201901010000000002.zip")));

            File.WriteAllText(Path.Combine(Fcp, "fc_201901010000000009.zip"), "newer");
            Import(Package("fc_201901010000000003.jcpkg", meta));
            Assert.False(File.Exists(Path.Combine(Fcp, "fc_201901010000000003.zip")));
            Assert.True(File.Exists(Path.Combine(Fcp, "fc_201901010000000009.zip")));
        }

        [Fact]
        public void MetaWithoutBuildNumberFailsTheImport()
        {
            var file = Package("bad_201901010000000001.jcpkg", "<Package><Name>bad</Name><Type>ReleaseMode</Type></Package>");
            // The constructor itself throws, so meta.xml is read before ImportPackage is ever
            // called.
            Assert.ThrowsAny<Exception>(() => new Importer(file, new Log()));
        }
    }
}
