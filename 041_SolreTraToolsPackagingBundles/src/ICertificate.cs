namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// A generic interface over an x509 certificate.
    /// </summary>
    public interface ICertificate
    {
        /// <summary>
        /// A unique identifier for the certificate, (e.g. thumbprint).
        /// </summary>
        string Identifier { get; }

        /// <summary>
        /// Indicates whether this certificate has a private key allowing signing.
        /// </summary>
        bool CanSign { get; }

        /// <summary>
        /// Sign data that has already been hashed.
        /// Throws an exception if the certificate lacks a private key.
        /// </summary>
        /// <param name="hash">The hashed data to sign.</param>
        /// <returns>The signature.</returns>
        byte[] SignHash(byte[] hash);

        /// <summary>
        /// Verify data that has already been hashed.
        /// </summary>
        /// <param name="hash">The hashed data to verify.</param>
        /// <param name="signature">The signature of the hash.</param>
        /// <returns>Whether it successfully verified.</returns>
        bool VerifyHash(byte[] hash, byte[] signature);
    }
}
