using System;
using System.IO;
using System.Linq;

namespace SolreTra.Tools.Packaging.Bundles.Bundle
{
    /// <summary>
    /// The start of a bundle file: the format bytes (<see cref="Bundles.Version.FileFormat"/>), the length (Int32, little-endian)
    /// and bytes of the table of contents, the length (Int32, 0 when unsigned) and bytes of its signature. The files' stored
    /// bytes follow; their offsets in the table of contents count from <see cref="DataStart"/>.
    /// The table of contents is the root directory written with a BinaryWriter (UTF-8): per entry its <see cref="EntryType"/>
    /// byte and name, then for a directory the Int32 count of its entries and the entries, for a file its
    /// <see cref="CompressionMethod"/> (Int32), offset and length (Int64) and the SHA-256 hash of its stored bytes (32 bytes).
    /// The signature is RSA over the SHA-256 hash of the table of contents.
    /// </summary>
    public class BundleHeader
    {
        public byte[] TableOfContents { get; private set; }

        public byte[] Signature { get; private set; }

        public long DataStart { get; private set; }

        public static BundleHeader Read(Stream stream)
        {
            var reader = new BinaryReader(stream);
            var format = reader.ReadBytes(Bundles.Version.FileFormat.Count);

            if (!format.SequenceEqual(Bundles.Version.FileFormat))
            {
                throw new InvalidDataException("Not a bundle, or a bundle of an unknown format.");
            }

            var header = new BundleHeader();
            header.TableOfContents = ReadBlock(reader);
            header.Signature = ReadBlock(reader);
            header.DataStart = format.Length + 8 + header.TableOfContents.Length + header.Signature.Length;

            if (header.Signature.Length == 0)
            {
                header.Signature = null;
            }

            return header;
        }

        private static byte[] ReadBlock(BinaryReader reader)
        {
            int length = reader.ReadInt32();
            var block = length < 0 ? null : reader.ReadBytes(length);

            if (block == null || block.Length != length)
            {
                throw new InvalidDataException("The bundle is truncated.");
            }

            return block;
        }
    }
}
