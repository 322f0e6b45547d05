// The TLS certificate of the controller stand-in: made once (self-signed, for 127.0.0.1 and
// localhost), kept in a PKCS#12 file, and put in the current user's trusted roots, so that the
// code's own HTTPS validation accepts it (under Mono: its certificate stores, old and new form).
using System;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Crypto.Parameters;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Security;

namespace ControllerStandIn
{
    public static class StandInCertificate
    {
        const string Password = "stand-in";

        /// <summary>Loads the certificate from <paramref name="path"/>, making it first if the file is missing, and trusts it.</summary>
        public static X509Certificate2 LoadOrCreate(string path)
        {
            if (!File.Exists(path))
            {
                // written aside and moved: test processes that start at once share the file, and none may read it half written
                var written = path + "." + Guid.NewGuid().ToString("N");
                File.WriteAllBytes(written, Create());
                try { File.Move(written, path); } catch (IOException) { File.Delete(written); }
            }
            var certificate = new X509Certificate2(path, Password, X509KeyStorageFlags.Exportable);
            Trust(certificate);
            return certificate;
        }

        static byte[] Create()
        {
            var random = new SecureRandom();
            var keys = new RsaKeyPairGenerator();
            keys.Init(new KeyGenerationParameters(random, 2048));
            var pair = keys.GenerateKeyPair();
            // A subject of its own per certificate, so that a new one never shadows an older trusted one.
            var name = new X509Name("CN=Controller stand-in " + Guid.NewGuid().ToString("N").Substring(0, 8));
            var generator = new Org.BouncyCastle.X509.X509V3CertificateGenerator();
            generator.SetSerialNumber(BigInteger.ProbablePrime(64, random));
            generator.SetIssuerDN(name);
            generator.SetSubjectDN(name);
            generator.SetNotBefore(DateTime.UtcNow.AddDays(-1));
            generator.SetNotAfter(DateTime.UtcNow.AddYears(5));
            generator.SetPublicKey(pair.Public);
            generator.AddExtension(X509Extensions.BasicConstraints, true, new BasicConstraints(true));
            // Mono checks the host name against DNS names only, so the address is also given as one.
            generator.AddExtension(X509Extensions.SubjectAlternativeName, false, new GeneralNames(new[]
            {
                new GeneralName(GeneralName.IPAddress, "127.0.0.1"), new GeneralName(GeneralName.DnsName, "127.0.0.1"), new GeneralName(GeneralName.DnsName, "localhost"),
            }));
            var certificate = generator.Generate(new Asn1SignatureFactory("SHA256WITHRSA", pair.Private, random));

            var store = new Pkcs12StoreBuilder().SetKeyAlgorithm(Org.BouncyCastle.Asn1.Pkcs.PkcsObjectIdentifiers.PbeWithShaAnd3KeyTripleDesCbc)
                .SetCertAlgorithm(Org.BouncyCastle.Asn1.Pkcs.PkcsObjectIdentifiers.PbeWithShaAnd3KeyTripleDesCbc).Build();
            var entry = new X509CertificateEntry(certificate);
            store.SetKeyEntry("stand-in", new AsymmetricKeyEntry(pair.Private), new[] { entry });
            using (var stream = new MemoryStream())
            {
                store.Save(stream, Password.ToCharArray(), random);
                return stream.ToArray();
            }
        }

        static void Trust(X509Certificate2 certificate)
        {
            var publicOnly = new X509Certificate2(certificate.Export(X509ContentType.Cert));
            var store = new X509Store(StoreName.Root, StoreLocation.CurrentUser);
            store.Open(OpenFlags.ReadWrite);
            if (store.Certificates.Find(X509FindType.FindByThumbprint, certificate.Thumbprint, false).Count == 0)
                store.Add(publicOnly);
            store.Close();
            // Mono's TLS reads trusted roots from its newer store, which only Mono.Security writes.
            const string monoSecurity = ", Mono.Security, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756";
            var manager = Type.GetType("Mono.Security.X509.X509StoreManager" + monoSecurity);
            var monoCertificate = Type.GetType("Mono.Security.X509.X509Certificate" + monoSecurity);
            if (manager == null || monoCertificate == null)
                return;
            var stores = manager.GetProperty("NewCurrentUser").GetValue(null);
            var trusted = stores.GetType().GetProperty("TrustedRoot").GetValue(stores);
            trusted.GetType().GetMethod("Import", new[] { monoCertificate })
                .Invoke(trusted, new[] { Activator.CreateInstance(monoCertificate, publicOnly.RawData) });
        }
    }
}
