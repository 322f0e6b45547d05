using System;
using System.IO;
using System.Linq;
using System.Security;
using System.Security.Cryptography;
using System.Text;
using SolreTra.Tools.Packaging.Bundles.Bundle;

namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// Reads a bundle (see <see cref="BundleHeader"/> for its layout). Its files are opened on demand from fresh streams.
    /// While the security source enables verification, opening a file first checks the table of contents' signature
    /// against the certificates of the certificate source, then the file's hash.
    /// </summary>
    public class BundleReader
    {
        private readonly Func<Stream> openBundleStream;
        private readonly ICertificateSource certificateSource;
        private readonly ISecurityEnablementSource securityEnablement;
        private readonly bool allowUnsigned;
        private readonly byte[] tableOfContentsHash;
        private bool signatureVerified;

        /// <summary>
        /// Gets the path the bundle was read from, or null when it was read from a stream callback.
        /// </summary>
        public string Path { get; }

        /// <summary>
        /// Gets the bundle's signature as text (Base64; empty when unsigned), as <see cref="ReadSignature"/> gives it.
        /// </summary>
        public string Signature { get; }

        public TableOfContents<ReadableFileEntry> TableOfContents { get; }

        /// <param name="deferVerification">Check the signature only when the first file is opened, not while constructing.</param>
        /// <param name="allowUnsigned">Accept a bundle that carries no signature.</param>
        public BundleReader(string path, ICertificateSource certificateSource, ISecurityEnablementSource securityEnablement, bool deferVerification, bool allowUnsigned)
            : this(() => new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read), certificateSource, securityEnablement, deferVerification, allowUnsigned)
        {
            Path = path;
        }

        public BundleReader(Func<Stream> openBundleStream, ICertificateSource certificateSource, ISecurityEnablementSource securityEnablement, bool deferVerification, bool allowUnsigned)
        {
            this.openBundleStream = openBundleStream ?? throw new ArgumentNullException(nameof(openBundleStream));
            this.certificateSource = certificateSource;
            this.securityEnablement = securityEnablement;
            this.allowUnsigned = allowUnsigned;

            BundleHeader header;
            using (var stream = openBundleStream())
            {
                header = BundleHeader.Read(stream);
            }

            using (var sha = SHA256.Create())
            {
                tableOfContentsHash = sha.ComputeHash(header.TableOfContents);
            }

            Signature = SignatureText(header);
            TableOfContents = new TableOfContents<ReadableFileEntry>(header.Signature);

            using (var reader = new BinaryReader(new MemoryStream(header.TableOfContents), Encoding.UTF8))
            {
                if ((EntryType)reader.ReadByte() != EntryType.Directory)
                {
                    throw new InvalidDataException("The bundle's table of contents does not start with a directory.");
                }

                reader.ReadString();
                ReadDirectory(reader, TableOfContents.Root, header.DataStart);
            }

            // Without a certificate source (a package that is only being installed) the check waits for the first
            // file opened while verification is on, and refuses it then.
            if (!deferVerification && certificateSource != null && VerificationEnabled)
            {
                VerifySignature();
            }
        }

        /// <summary>
        /// Reads only the signature of a bundle, as text: the key under which a loaded bundle is known.
        /// </summary>
        public static string ReadSignature(Func<Stream> openBundleStream)
        {
            using (var stream = openBundleStream())
            {
                return SignatureText(BundleHeader.Read(stream));
            }
        }

        private static string SignatureText(BundleHeader header)
        {
            return header.Signature == null ? string.Empty : Convert.ToBase64String(header.Signature);
        }

        private bool VerificationEnabled => securityEnablement?.VerificationEnabled ?? true;

        private void ReadDirectory(BinaryReader reader, DirectoryEntry<ReadableFileEntry> directory, long dataStart)
        {
            int count = reader.ReadInt32();

            for (int i = 0; i < count; i++)
            {
                var type = (EntryType)reader.ReadByte();
                var name = reader.ReadString();

                if (type == EntryType.Directory)
                {
                    var subdirectory = new DirectoryEntry<ReadableFileEntry>(name);
                    ReadDirectory(reader, subdirectory, dataStart);
                    directory.Add(subdirectory);
                }
                else if (type == EntryType.File)
                {
                    var compression = (CompressionMethod)reader.ReadInt32();
                    long offset = reader.ReadInt64();
                    long length = reader.ReadInt64();
                    var hash = reader.ReadBytes(32);
                    directory.Add(new ReadableFileEntry(name, this, new Window(openBundleStream, dataStart + offset, length, compression), hash));
                }
                else
                {
                    throw new InvalidDataException("Unknown entry type in bundle.");
                }
            }
        }

        private void VerifySignature()
        {
            if (signatureVerified)
            {
                return;
            }

            var signature = TableOfContents.Signature;

            if (signature == null)
            {
                if (allowUnsigned)
                {
                    return;
                }

                throw new SecurityException("The bundle is not signed.");
            }

            var certificates = certificateSource?.Certificates ?? Enumerable.Empty<ICertificate>();

            if (!certificates.Any(certificate => certificate.VerifyHash(tableOfContentsHash, signature)))
            {
                throw new SecurityException("The bundle's signature does not match any known certificate.");
            }

            signatureVerified = true;
        }

        internal Stream OpenFile(ReadableFileEntry entry)
        {
            if (VerificationEnabled)
            {
                VerifySignature();

                byte[] hash;
                using (var stored = entry.Window.OpenWithoutDecompression())
                using (var sha = SHA256.Create())
                {
                    hash = sha.ComputeHash(stored);
                }

                if (!hash.SequenceEqual(entry.Hash))
                {
                    throw new SecurityException($"The contents of '{entry.Name}' do not match the bundle's table of contents.");
                }
            }

            return entry.Window.Open();
        }
    }
}
