// CMS (PKCS#7) detached-signature members of the BouncyCastle FIPS API, as 020 Stick's
// AreInstallerFilesSigned calls them: a small DER reader over SignedData, with RSA (PKCS#1 v1.5)
// verification through the framework's X509Certificate2.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace Org.BouncyCastle.Asn1
{
    public class DerObjectIdentifier
    {
        public DerObjectIdentifier(string id) { Id = id; }
        public string Id { get; }
        public override bool Equals(object obj) => obj is DerObjectIdentifier other && other.Id == Id;
        public override int GetHashCode() => Id.GetHashCode();
        public override string ToString() => Id;

        internal static DerObjectIdentifier FromContent(byte[] content)
        {
            var parts = new List<long> { content[0] / 40, content[0] % 40 };
            long value = 0;
            for (var i = 1; i < content.Length; i++)
            {
                value = (value << 7) | (content[i] & 0x7FL);
                if ((content[i] & 0x80) == 0) { parts.Add(value); value = 0; }
            }
            return new DerObjectIdentifier(string.Join(".", parts));
        }
    }

    /// <summary>One DER element: its tag, its whole encoding and its content.</summary>
    internal class Der
    {
        public int Tag;
        public byte[] Encoded, Content;

        public static Der Read(byte[] data, ref int offset)
        {
            var start = offset;
            if (offset + 2 > data.Length) throw new Cms.CmsException("Truncated DER data");
            var tag = data[offset++];
            int length = data[offset++];
            // Only definite lengths are read, and an indefinite length throws. BouncyCastle's
            // CmsSignedDataParser is a streaming parser that also accepts BER indefinite-length
            // encodings, so a signature encoded that way fails here.
            if (length > 0x80)
            {
                var count = length & 0x7F;
                length = 0;
                for (var i = 0; i < count; i++) length = (length << 8) | data[offset++];
            }
            else if (length == 0x80) throw new Cms.CmsException("Indefinite length is not DER");
            if (length < 0 || offset + length > data.Length) throw new Cms.CmsException("Truncated DER data");
            var der = new Der { Tag = tag, Content = new byte[length], Encoded = new byte[offset + length - start] };
            Array.Copy(data, offset, der.Content, 0, length);
            Array.Copy(data, start, der.Encoded, 0, der.Encoded.Length);
            offset += length;
            return der;
        }

        public List<Der> Children()
        {
            var list = new List<Der>();
            for (var offset = 0; offset < Content.Length;) list.Add(Read(Content, ref offset));
            return list;
        }
    }
}

namespace Org.BouncyCastle.Asn1.X509
{
    public class AlgorithmIdentifier
    {
        public AlgorithmIdentifier(DerObjectIdentifier algorithm) { Algorithm = algorithm; }
        public DerObjectIdentifier Algorithm { get; }
    }
}

namespace Org.BouncyCastle.Cert
{
    public class X509Certificate
    {
        public X509Certificate(byte[] encoding) { Certificate = new X509Certificate2(encoding); }
        internal X509Certificate2 Certificate { get; }
    }
}

namespace Org.BouncyCastle.Operators
{
    public class PkixSignerInformationVerifierProvider
    {
        public PkixSignerInformationVerifierProvider(Cert.X509Certificate certificate) { Certificate = certificate; }
        internal Cert.X509Certificate Certificate { get; }
    }
}

namespace Org.BouncyCastle.Cms
{
    using Org.BouncyCastle.Asn1;
    using Org.BouncyCastle.Asn1.X509;

    public class CmsException : Exception
    {
        public CmsException(string message) : base(message) { }
    }

    public static class CmsAlgorithm
    {
        public static readonly DerObjectIdentifier Sha256 = new DerObjectIdentifier("2.16.840.1.101.3.4.2.1");
        public static readonly DerObjectIdentifier Sha384 = new DerObjectIdentifier("2.16.840.1.101.3.4.2.2");
        public static readonly DerObjectIdentifier Sha512 = new DerObjectIdentifier("2.16.840.1.101.3.4.2.3");
    }

    public class SignerInformationStore
    {
        private readonly List<SignerInformation> signers;
        internal SignerInformationStore(List<SignerInformation> signers) { this.signers = signers; }
        public ICollection<SignerInformation> GetAll() => signers;
    }

    public class CmsSignedDataParser
    {
        private readonly List<SignerInformation> signers;

        public CmsSignedDataParser(byte[] signature) : this(signature, null) { }

        internal CmsSignedDataParser(byte[] signature, IDictionary<DerObjectIdentifier, byte[]> hashes)
        {
            try
            {
                var offset = 0;
                var contentInfo = Der.Read(signature, ref offset).Children();
                if (DerObjectIdentifier.FromContent(contentInfo[0].Content).Id != "1.2.840.113549.1.7.2")
                    throw new CmsException("Not a CMS SignedData object");
                var signedData = contentInfo[1].Children()[0].Children();
                signers = signedData.Last(x => x.Tag == 0x31).Children().Select(x => new SignerInformation(x, hashes)).ToList();
            }
            catch (Exception e) when (!(e is CmsException))
            {
                throw new CmsException("Malformed CMS signature: " + e.Message);
            }
        }

        public SignerInformationStore GetSignerInfos() => new SignerInformationStore(signers);
    }

    /// <summary>
    /// The signature of detached content, given as its digest per digest algorithm.
    /// </summary>
    public class CmsSignedData
    {
        private readonly CmsSignedDataParser parser;
        public CmsSignedData(IDictionary<DerObjectIdentifier, byte[]> hashes, byte[] signature) { parser = new CmsSignedDataParser(signature, hashes); }
        public SignerInformationStore GetSignerInfos() => parser.GetSignerInfos();
    }

    public class SignerInformation
    {
        private readonly byte[] signedAttributes, signature, contentDigest;

        internal SignerInformation(Der signerInfo, IDictionary<DerObjectIdentifier, byte[]> hashes)
        {
            var fields = signerInfo.Children();
            DigestAlgorithmID = new AlgorithmIdentifier(DerObjectIdentifier.FromContent(fields[2].Children()[0].Content));
            var attributes = fields.FirstOrDefault(x => x.Tag == 0xA0);
            if (attributes != null)
            {
                // Signed over as a DER SET, not as the [0] IMPLICIT field.
                signedAttributes = (byte[])attributes.Encoded.Clone();
                signedAttributes[0] = 0x31;
            }
            signature = fields.First(x => x.Tag == 0x04).Content;
            if (hashes != null && hashes.TryGetValue(DigestAlgorithmID.Algorithm, out var digest))
                contentDigest = digest;
        }

        public AlgorithmIdentifier DigestAlgorithmID { get; }

        public bool Verify(Operators.PkixSignerInformationVerifierProvider verifierProvider)
        {
            if (contentDigest == null)
                throw new CmsException("No digest of the content for " + DigestAlgorithmID.Algorithm);
            // Only the SHA-256, SHA-384 and SHA-512 digest OIDs are mapped, and any other digest
            // algorithm throws here; BouncyCastle accepts a wider set of digests.
            var name = DigestAlgorithmID.Algorithm.Equals(CmsAlgorithm.Sha256) ? HashAlgorithmName.SHA256
                : DigestAlgorithmID.Algorithm.Equals(CmsAlgorithm.Sha384) ? HashAlgorithmName.SHA384
                : DigestAlgorithmID.Algorithm.Equals(CmsAlgorithm.Sha512) ? HashAlgorithmName.SHA512
                : throw new CmsException("Unsupported digest algorithm " + DigestAlgorithmID.Algorithm);
            var signedHash = contentDigest;
            if (signedAttributes != null)
            {
                var offset = 0;
                var messageDigest = Der.Read(signedAttributes, ref offset).Children()
                    .Select(x => x.Children())
                    .FirstOrDefault(x => DerObjectIdentifier.FromContent(x[0].Content).Id == "1.2.840.113549.1.9.4");
                if (messageDigest == null || !messageDigest[1].Children()[0].Content.SequenceEqual(contentDigest))
                    return false;
                using (var hasher = IncrementalHash.CreateHash(name))
                {
                    hasher.AppendData(signedAttributes);
                    signedHash = hasher.GetHashAndReset();
                }
            }
            // Only an RSA key with PKCS#1 v1.5 padding is tried, and the SignerInfo's signature
            // algorithm field is never read. BouncyCastle also verifies ECDSA, DSA and RSA-PSS
            // signers; here such a signer either throws for lack of an RSA key or fails the PKCS#1
            // check.
            using (var rsa = verifierProvider.Certificate.Certificate.GetRSAPublicKey())
            {
                if (rsa == null)
                    throw new CmsException("Only RSA signer certificates are supported");
                return rsa.VerifyHash(signedHash, signature, name, RSASignaturePadding.Pkcs1);
            }
        }
    }
}
