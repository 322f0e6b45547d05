/*
 * Writes the bundle as format bytes, TOC length, TOC, signature length, signature, then the
 * concatenated file data. The TOC is written depth-first: each directory gives a type byte, its
 * name and a child count, then its subdirectories, then its files. Each file records its
 * compression, its offset in the data section, its stored length and a SHA-256 of its stored
 * bytes. The signature is taken over a SHA-256 of the TOC alone. File contents are thus covered
 * through their hashes in the signed TOC.
 */
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Useful.IO;

/// <summary>
/// Test helper: writes a bundle in the layout that BundleReader reads (see Bundles.Bundle.BundleHeader),
/// signed with the given certificate (unsigned when null).
/// </summary>
public static class BundleWriter
{
    public static DirectoryEntry<WritableFileEntry> Directory(string name, params Entry[] entries)
    {
        var directory = new DirectoryEntry<WritableFileEntry>(name);
        // Children are added in argument order; WriteDirectory later emits subdirectories before
        // files.
        foreach (var entry in entries) directory.Add(entry);
        return directory;
    }

    public static WritableFileEntry File(string name, string text) =>
        new WritableFileEntry(name, () => new MemoryStream(Encoding.UTF8.GetBytes(text)));

    public static byte[] Write(DirectoryEntry<WritableFileEntry> root, CompressionMethod compression, ICertificate signer)
    {
        var data = new MemoryStream();
        var toc = new MemoryStream();
        // BinaryWriter length-prefixes each string; disposing it closes toc, but
        // MemoryStream.ToArray still works on a closed stream.
        using (var writer = new BinaryWriter(toc, Encoding.UTF8))
        {
            WriteDirectory(writer, root, data, compression);
        }

        var tocBytes = toc.ToArray();
        // A null signer gives a zero-length signature, which the reader treats as unsigned.
        var signature = signer == null ? new byte[0] : signer.SignHash(SHA256.Create().ComputeHash(tocBytes));
        var bundle = new MemoryStream();
        using (var writer = new BinaryWriter(bundle))
        {
            writer.Write(SolreTra.Tools.Packaging.Bundles.Version.FileFormat.ToArray());
            // Lengths are 32-bit ints, so the reader can find the signature and the start of the
            // data section.
            writer.Write(tocBytes.Length);
            writer.Write(tocBytes);
            writer.Write(signature.Length);
            writer.Write(signature);
            // File offsets in the TOC count from the start of this data block.
            writer.Write(data.ToArray());
        }

        return bundle.ToArray();
    }

    private static void WriteDirectory(BinaryWriter writer, DirectoryEntry<WritableFileEntry> directory, MemoryStream data, CompressionMethod compression)
    {
        writer.Write((byte)EntryType.Directory);
        writer.Write(directory.Name);
        // The child count tells the reader how many entries belong to this directory before the
        // next sibling starts.
        writer.Write(directory.Subdirectories.Count() + directory.Files.Count());

        foreach (var subdirectory in directory.Subdirectories)
        {
            WriteDirectory(writer, subdirectory, data, compression);
        }

        foreach (var file in directory.Files)
        {
            var stored = new MemoryStream();
            // Deflate and GZip streams are opened with leaveOpen true, and None goes through
            // LeaveOpenStream. Disposing the target then flushes any final block without closing
            // stored, which is read right after.
            using (var source = file.OpenRead())
            using (var target = compression == CompressionMethod.Deflate ? new DeflateStream(stored, CompressionMode.Compress, true)
                : compression == CompressionMethod.GZip ? new GZipStream(stored, CompressionMode.Compress, true) : (Stream)new LeaveOpenStream(stored))
            {
                source.CopyTo(target);
            }

            var bytes = stored.ToArray();
            writer.Write((byte)EntryType.File);
            writer.Write(file.Name);
            writer.Write((int)compression);
            // The offset is the data length before this file is appended: for example, the first
            // file gets 0, and a second file gets the first file's stored length.
            writer.Write(data.Length);
            // The stored length is the compressed length, written as a long.
            writer.Write((long)bytes.Length);
            // The hash covers the stored bytes, compressed if a method was chosen, not the
            // original text.
            writer.Write(SHA256.Create().ComputeHash(bytes));
            data.Write(bytes, 0, bytes.Length);
        }
    }

}
