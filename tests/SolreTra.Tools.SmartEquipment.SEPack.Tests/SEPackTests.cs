/*
 * Tests SEPackWriter and SEPackReader on a package of two partitions built in memory. Reading back
 * gives each partition's content by name. The leading TOC decodes with a plain GZipStream. Names
 * follow a slash-separated pattern of model, number, version, name and extension. A damaged
 * partition fails its own CRC check without affecting the other, and a truncated package is
 * refused when opened.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using SolreTra.Tools.SmartEquipment.SEPack;
using Xunit;

public class SEPackTests
{
    static byte[] Pack()
    {
        // Finish writes the whole package into output, and the result is copied out before both
        // are disposed.
        using (var writer = new SEPackWriter("SE-100", 7, "2.1.0"))
        using (var output = new MemoryStream())
        {
            writer.AddFile("SE-100", 1, "2.1.0", "main", "bin", new MemoryStream(Encoding.ASCII.GetBytes("main code")), null);
            writer.AddFile("SE-100", 1, "2.1.0", "params", "xml", new MemoryStream(Encoding.ASCII.GetBytes("<p/>")), null);
            writer.Finish(output);
            return output.ToArray();
        }
    }

    static string Read(SEPackReader reader, string name)
    {
        using (var text = new StreamReader(reader.OpenPartition(name))) return text.ReadToEnd();
    }

    [Fact]
    public void WritesAPackageAndReadsItBack()
    {
        var bytes = Pack();
        var reader = new SEPackReader(new MemoryStream(bytes));

        // Partition names are listed in the order the files were added.
        Assert.Equal(2, reader.PartitionNames.Count());
        Assert.Equal("main code", Read(reader, reader.PartitionNames.First()));
        Assert.Equal("<p/>", Read(reader, reader.PartitionNames.Last()));

        // The TOC is a standard gzip member: its header CRC16 and trailer check out with a plain GZipStream.
        using (var toc = new StreamReader(new GZipStream(new MemoryStream(bytes), CompressionMode.Decompress)))
            Assert.StartsWith("## TOC Start ##", toc.ReadLine());
    }

    [Fact]
    public void AVersionOfOneNumberIsPacked()
    {
        using (var writer = new SEPackWriter("SE-100", 7, "1"))
        {
            writer.AddFile("SE-100", 1, "1", "main", "bin", new MemoryStream(Encoding.ASCII.GetBytes("main code")), null);
            // The header has the form model/number/version/TOC/pkg, and a version with no dots is
            // accepted.
            Assert.Equal("SE-100/7/1/TOC/pkg", writer.PackageHeader);
            // Each partition name takes the model, number and version given to AddFile, then the
            // partition name and extension.
            Assert.Equal(new[] { "SE-100/1/1/main/bin" }, writer.PartitionNames);
        }
    }

    [Fact]
    public void ACorruptedPartitionFailsItsCrcCheck()
    {
        var bytes = Pack();
        // A gzip member ends with a 4-byte CRC-32 and a 4-byte length, so eight bytes from the end
        // is the first CRC byte.
        bytes[bytes.Length - 8] ^= 0xFF; // the last partition's CRC-32
        var reader = new SEPackReader(new MemoryStream(bytes));
        Assert.ThrowsAny<Exception>(() => Read(reader, reader.PartitionNames.Last())); // Mono: IOException, .NET: InvalidDataException
        // The first partition still reads, so each partition is checked on its own.
        Assert.Equal("main code", Read(reader, reader.PartitionNames.First()));
    }

    [Fact]
    public void ATruncatedPackageIsRefused()
    {
        var bytes = Pack();
        // Cutting the last three bytes leaves the final trailer incomplete, and the constructor
        // throws.
        Assert.Throws<InvalidDataException>(() => new SEPackReader(new MemoryStream(bytes, 0, bytes.Length - 3)));
    }
}
