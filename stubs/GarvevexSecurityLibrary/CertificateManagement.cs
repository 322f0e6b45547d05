// Stand-in for the outside GarvevexSecurityLibrary's certificate helpers
// (namespace SolreTra.Garvevex.GarvevexSecurityLibrary.CertificateManagement; no part holds them, no registry serves them)
// that 046 CertificateLookup uses: reading a certificate file, the valid certificates of a store and
// a certificate's authority key id.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;

namespace SolreTra.Garvevex.GarvevexSecurityLibrary.CertificateManagement
{
    public class X509CertificateWrapper
    {
        private readonly byte[] data;

        public X509CertificateWrapper(Stream certificate)
        {
            var copy = new MemoryStream();
            certificate.CopyTo(copy);
            data = copy.ToArray();
        }

        public X509Certificate2 AsX509Certificate2()
        {
            return new X509Certificate2(data);
        }
    }

    public static class CertificateUtils
    {
        /// <summary>The certificates of a store that are valid now.</summary>
        public static IEnumerable<X509Certificate2> FindCurrentCertificatesFromStore(string storeName, StoreLocation location)
        {
            var store = new X509Store(storeName, location);
            store.Open(OpenFlags.ReadOnly);
            try
            {
                DateTime now = DateTime.Now;
                return store.Certificates.OfType<X509Certificate2>().Where(c => c.NotBefore <= now && now <= c.NotAfter).ToList();
            }
            finally
            {
                store.Close();
            }
        }

        /// <summary>The key identifier of the Authority Key Identifier extension (2.5.29.35) as hex, or null.</summary>
        public static string GetAuthorityKeyId(this X509Certificate2 certificate)
        {
            X509Extension extension = certificate.Extensions.OfType<X509Extension>().FirstOrDefault(e => e.Oid.Value == "2.5.29.35");
            if (extension == null)
                return null;
            byte[] raw = extension.RawData;
            // SEQUENCE { [0] keyIdentifier ... }: the key id is the first context tag 0x80.
            int at = Array.IndexOf(raw, (byte)0x80, 2);
            if (at < 0 || at + 1 >= raw.Length)
                return null;
            int length = raw[at + 1];
            return BitConverter.ToString(raw, at + 2, Math.Min(length, raw.Length - at - 2)).Replace("-", string.Empty);
        }
    }
}
