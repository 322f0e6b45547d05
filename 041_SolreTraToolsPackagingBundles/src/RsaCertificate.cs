/*
 * Wraps an RSA key pair under a text identifier. It can generate 2048-bit keys, sign and verify
 * SHA-256 hashes, and write or read keys in a two-section text format. The format is a header of
 * "Name: value" lines, a blank line, then the key as the provider's XML. Import and Generate fill
 * a temporary provider whose parameters are copied into a provider owned by the new instance,
 * which Dispose releases.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace SolreTra.Tools.Packaging.Bundles
{
    public class RsaCertificate : ICertificate, IDisposable
    {
        private RSACryptoServiceProvider rsa;
        private bool disposedValue;

        public string Identifier { get; }

        public bool CanSign => !rsa.PublicOnly;

        /// <summary>
        /// Copying the parameters into a fresh provider is what lets Import and Generate dispose
        /// their temporary providers right after calling this constructor.
        /// </summary>
        private RsaCertificate(string identifier, RSAParameters rsp)
        {
            Identifier = identifier;
            rsa = new RSACryptoServiceProvider();
            rsa.ImportParameters(rsp);
        }

        public static RsaCertificate Import(Stream stream)
        {
            using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
            {
                using (StreamReader reader = new StreamReader(stream))
                {
                    string identifier = null;
                    string line;

                    // The first section of the file is an appendable list of parameter names
                    while (!string.IsNullOrEmpty(line = reader.ReadLine()))
                    {
                        // The limit of two splits only at the first colon, so "Identifier: a:b"
                        // yields the identifier "a:b".
                        string[] values = line.Split(new char[] { ':' }, 2);

                        if (values[0] == "Identifier")
                        {
                            identifier = values[1].Trim();
                        }
                    }

                    // The header loop stops at the first empty line or end of stream. Unknown
                    // names are ignored, and if Identifier appears twice the last one wins.
                    if (string.IsNullOrEmpty(identifier))
                    {
                        throw new Exception("Could not determine a valid identifier for the RSA key");
                    }

                    // Move to the second section and read it fully
                    rsa.FromXmlString(reader.ReadToEnd());
                    // Private parameters are exported only when the XML carried them, so a
                    // public-only file gives an instance whose CanSign is false.
                    return new RsaCertificate(identifier, rsa.ExportParameters(!rsa.PublicOnly));
                }
            }
        }

        public static RsaCertificate Generate(string identifier)
        {
            if (string.IsNullOrEmpty(identifier))
            {
                throw new ArgumentException("identifier cannot be null or empty");
            }

            using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(2048))
            {
                return new RsaCertificate(identifier, rsa.ExportParameters(includePrivateParameters: true));
            }
        }

        public void Export(Stream stream, bool includePrivateKey)
        {
            string keyXml = rsa.ToXmlString(includePrivateKey);

            {
                // leaveOpen keeps the caller's stream usable, and disposing the writer flushes the
                // buffered text into it.
                using (StreamWriter writer = new StreamWriter(stream, Encoding.UTF8, 1024, leaveOpen: true))
                {
                    // This blank line is what ends the header loop in Import.
                    writer.Write("Identifier: "); writer.WriteLine(Identifier); writer.WriteLine();

                    // Write the rest of the file
                    writer.Write(keyXml);
                }
            }
        }

        public byte[] SignHash(byte[] hash)
        {
            // The caller supplies an already computed SHA-256 hash, and signing needs the private
            // key.
            return rsa.SignHash(hash, CryptoConfig.MapNameToOID("SHA256"));
        }

        public bool VerifyHash(byte[] hash, byte[] signature)
        {
            return rsa.VerifyHash(hash, CryptoConfig.MapNameToOID("SHA256"), signature);
        }

        public RsaCertificate GetPublicCertificate()
        {
            // The new instance owns its own provider with public parameters only, so its CanSign
            // is false.
            return new RsaCertificate(Identifier, rsa.ExportParameters(includePrivateParameters: false));
        }

        public override string ToString()
        {
            return Identifier + (CanSign ? " [private]" : " [public]");
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                // Since rsa is set to null here, members called after Dispose cannot reach a
                // provider.
                rsa.Dispose();
                rsa = null;
                disposedValue = true;
            }
        }

        ~RsaCertificate()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
