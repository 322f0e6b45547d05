/*
 * Tests BundleReader against bundles produced by BundleWriter, with a stream factory, a list of
 * known certificates and a verification switch. A correctly signed bundle must open and give back
 * its files under every compression method. Refusal is checked for an unknown signer, for an
 * unsigned bundle while verification is on, for a file altered after signing, and for a wrong
 * format header. With deferred checking, a signature refusal appears at the first file read;
 * otherwise the constructor throws.
 */
using System.IO;
using System.Linq;
using System.Security;
using SolreTra.Tools.Packaging.Bundles;
using Xunit;
using static BundleWriter;

public class BundleReaderTests
{
    class KnownCertificates : ICertificateSource
    {
        /// <summary>
        /// Set by Read to the one certificate the reader should trust.
        /// </summary>
        public ICertificate[] List;
        public System.Collections.Generic.IEnumerable<ICertificate> Certificates => List;
    }

    class Enablement : ISecurityEnablementSource
    {
        /// <summary>
        /// Starts enabled; settable so a test can switch verification off after the reader exists.
        /// </summary>
        public bool VerificationEnabled { get; set; } = true;
    }

    /// <summary>
    /// One generated key pair shared by every test in the class.
    /// </summary>
    static readonly RsaCertificate Signer = RsaCertificate.Generate("controller tools");

    /// <summary>
    /// A root holding .version with "1.2" and a feature folder with info.xml.
    /// </summary>
    static DirectoryEntry<WritableFileEntry> Tree() =>
        Directory("", File(".version", "1.2"), Directory("feature", File("info.xml", "<info/>")));

    /// <summary>
    /// Wraps the bytes in a factory that opens a fresh stream on each call; defer chooses whether a
    /// signature refusal waits for the first file read or comes from the constructor.
    /// </summary>
    static BundleReader Read(byte[] bundle, ICertificate known, bool defer = true, Enablement enablement = null) =>
        new BundleReader(() => new MemoryStream(bundle), new KnownCertificates { List = new[] { known } }, enablement ?? new Enablement(), defer, false);

    static string Text(Entry entry)
    {
        using (var reader = new StreamReader(((ReadableFileEntry)entry).OpenFile())) return reader.ReadToEnd();
    }

    [Theory]
    [InlineData(CompressionMethod.None)]
    [InlineData(CompressionMethod.Deflate)]
    [InlineData(CompressionMethod.GZip)]
    public void OpensASignedBundleAndReadsItsFiles(CompressionMethod compression)
    {
        var bytes = Write(Tree(), compression, Signer);
        var reader = Read(bytes, Signer.GetPublicCertificate());

        Assert.Equal("1.2", Text(reader.TableOfContents.Root[".version"]));
        var feature = reader.TableOfContents.Root.Subdirectories.Single();
        Assert.Equal("feature", feature.Name);
        Assert.Equal("<info/>", Text(feature.Files.Single()));
        Assert.Null(reader.TableOfContents.Root["missing"]);
        // The static ReadSignature gives the same signature bytes the opened reader exposes.
        Assert.Equal(reader.Signature, BundleReader.ReadSignature(() => new MemoryStream(bytes)));
    }

    [Fact]
    public void ABundleSignedByAnUnknownCertificateIsRefused()
    {
        var other = RsaCertificate.Generate("someone else");
        // Signed by a key the reader does not know, so reading a file is refused.
        var reader = Read(Write(Tree(), CompressionMethod.None, other), Signer.GetPublicCertificate());
        Assert.Throws<SecurityException>(() => Text(reader.TableOfContents.Root[".version"]));
        Assert.Throws<SecurityException>(() => Read(Write(Tree(), CompressionMethod.None, other), Signer.GetPublicCertificate(), defer: false));
    }

    [Fact]
    public void AnUnsignedBundleIsRefusedUnlessVerificationIsOff()
    {
        var enablement = new Enablement();
        // An empty signature with verification on is refused at the first read.
        var reader = Read(Write(Tree(), CompressionMethod.None, null), Signer, enablement: enablement);
        Assert.Throws<SecurityException>(() => Text(reader.TableOfContents.Root[".version"]));
        // The reader was built while verification was on; switching it off afterwards still lets
        // the read through, so the switch is consulted at read time.
        enablement.VerificationEnabled = false;
        Assert.Equal("1.2", Text(reader.TableOfContents.Root[".version"]));
    }

    [Fact]
    public void AFileChangedAfterSigningIsRefused()
    {
        var bytes = Write(Tree(), CompressionMethod.None, Signer);
        // With no compression, file bytes sit raw in the data section at the end, and files follow
        // subdirectories. The last "1.2" is therefore the .version content, not the TOC or
        // signature.
        var at = Enumerable.Range(0, bytes.Length - 2).Last(i => bytes[i] == (byte)'1' && bytes[i + 1] == (byte)'.' && bytes[i + 2] == (byte)'2');
        // The TOC and its signature stay intact, but the file's bytes no longer match the SHA-256
        // the TOC records for them.
        bytes[at] = (byte)'9';
        var reader = Read(bytes, Signer);
        Assert.Throws<SecurityException>(() => Text(reader.TableOfContents.Root[".version"]));
    }

    [Fact]
    public void AFileOfAnotherFormatIsNoBundle()
    {
        var bytes = Write(Tree(), CompressionMethod.None, Signer);
        // Changes the leading format byte, so the reader rejects the stream as no bundle, with
        // InvalidDataException rather than SecurityException.
        bytes[0] = 2;
        Assert.Throws<InvalidDataException>(() => Read(bytes, Signer));
    }
}
