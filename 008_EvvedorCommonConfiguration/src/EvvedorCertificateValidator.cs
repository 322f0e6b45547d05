/*
 * Checks whether a signed file's signer certificate was issued by one expected issuer and has a
 * certificate with a fixed thumbprint somewhere in its built chain. Any exception is reduced to a
 * plain false result.
 */
namespace Evvedor.Common.Configuration
{
    using System;
    using System.Linq;
    using System.Security.Cryptography.X509Certificates;

    public static class EvvedorCertificateValidator
    {
        public static string CertHash { get; set; }

        public static bool ValidateCertificate(string appName)
        {
            
            try
            {
                // CreateFromSignedFile reads the signer certificate embedded in the file at
                // appName; an unsigned or unreadable file throws, which the catch turns into
                // false.
                var cert = new X509Certificate2(X509Certificate.CreateFromSignedFile(appName));
                var certCn = cert.GetNameInfo(X509NameType.SimpleName, false);
                var certThumbprint = "a6e879e3ed278c11d984c3d5a8109bcbea361861";
                var value = cert.GetCertHashString();

                var issuer = "CN=DigiCert Trusted G4 Code Signing RSA4096 SHA384 2021 CA1, O=\"DigiCert, Inc.\", C=US";

                // Both sides are lowercased, so the comparison ignores case but still needs the
                // whole distinguished name to match exactly, including component order and
                // quoting.
                var publisherCheck = cert.IssuerName.Name.ToString().ToLower().Equals(issuer.ToLower());
                // Expired or not-yet-valid certificates are accepted, revocation is never checked,
                // and the zero retrieval timeout keeps Build from waiting on network downloads.
                var chain = new X509Chain
                    {ChainPolicy =
                         {
                             VerificationFlags = X509VerificationFlags.IgnoreNotTimeValid,
                             RevocationFlag = X509RevocationFlag.ExcludeRoot,
                             RevocationMode = X509RevocationMode.NoCheck,
                             VerificationTime = DateTime.Now,
                             UrlRetrievalTimeout = new TimeSpan(0, 0, 0),
                             ExtraStore = { cert }
                         }
                    };

                // build (and verify) chain
                var chainBuilt = chain.Build(cert);
                // The thumbprint is lowercased to match the lowercase certThumbprint; a match on
                // any chain element, the signer certificate itself included, passes this check.
                var chainCheck = chain.ChainElements.Cast<X509ChainElement>().Any(x => x.Certificate.Thumbprint.ToLower() == certThumbprint);

                // the certificate must come from the expected issuer, chain to a trusted root and carry the expected certificate in its chain
                var validated = chainBuilt && publisherCheck && chainCheck;
                return validated;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
