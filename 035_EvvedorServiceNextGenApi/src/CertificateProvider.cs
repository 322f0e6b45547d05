/*
 * Builds a new self-signed RSA certificate for server authentication on each call. It uses a
 * 2048-bit key, a SHA-256 signature and key-usage flags for signing and encipherment, and is valid
 * from one day ago to two years ahead. It is reimported through a PFX protected by a one-off
 * password, so the returned object holds its private key in the machine key set.
 */
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace Evvedor.Service.NextGen.Api
{
    public static class CertificateProvider
    {
        public static X509Certificate2 GetSelfSignedCertificate(string commonName, string friendlyName)
        {
            string password = Guid.NewGuid().ToString();
            int keySize = 2048;
            int validityYears = 2;
            HashAlgorithmName hashAlgorithm = HashAlgorithmName.SHA256;
            using (RSA rsa = RSA.Create(keySize))
            {
                var request = new CertificateRequest("cn=" + commonName, rsa, hashAlgorithm, RSASignaturePadding.Pkcs1);
                request.CertificateExtensions.Add(new X509KeyUsageExtension(X509KeyUsageFlags.DataEncipherment | X509KeyUsageFlags.KeyEncipherment | X509KeyUsageFlags.DigitalSignature, false));
                // This OID is the server authentication extended key usage, and false marks the
                // extension as not critical.
                request.CertificateExtensions.Add(new X509EnhancedKeyUsageExtension(new OidCollection { new Oid("1.3.6.1.5.5.7.3.1") }, false));

                var selfSigned = request.CreateSelfSigned(DateTimeOffset.Now.AddDays(-1), DateTimeOffset.Now.AddYears(validityYears));
                var certificate = new X509Certificate2(selfSigned.Export(X509ContentType.Pfx, password), password, X509KeyStorageFlags.MachineKeySet);
                if (OperatingSystem.IsWindows()) certificate.FriendlyName = friendlyName; // Windows only (PlatformNotSupported on Unix)
                return certificate;
            }
        }
    }
}
