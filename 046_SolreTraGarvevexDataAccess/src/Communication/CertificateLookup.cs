/*
 * Locates BACnet/SC operational certificates and candidate issuer certificates named by the
 * Configuration settings, reading them from a CurrentUser certificate store or from files on disk.
 * In both lookups a non-blank SCCertificateStore wins, and the file path settings are then not
 * consulted. The operational lookup keeps store certificates with a private key and, when several
 * remain, narrows them by a friendly-name prefix. The issuer lookup keeps time-valid certificates
 * with KeyCertSign usage, ranks those matching the operational certificate's authority key id
 * first, and caps the count. With neither source configured, each method logs a warning and
 * returns an empty sequence.
 */
using SolreTra.Garvevex.GarvevexSecurityLibrary.CertificateManagement;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;

namespace SolreTra.Garvevex.DataAccess.Communication
{
   public static class CertificateLookup
   {
      public static IEnumerable<X509Certificate2> FindCurrentBacnetSCCertificatesFromConfiguration()
      {
         string store = Configuration.SCCertificateStore;
         if (!string.IsNullOrWhiteSpace(store))
         {
            IEnumerable<X509Certificate2> certificates = FindCurrentBACnetSCCertificatesFromStore(store);

            // if there is not exactly one certificate, we cannot assume it is BEWMCert
            // and other certificates in the store may incorrectly assume SC_MANAGER role
            if (certificates.Count() == 1)
            {
               // A single certificate is returned as is, even when its friendly name does not
               // match SCCertificateFriendlyName.
               return certificates;
            }

            string certNameFilter = Configuration.SCCertificateFriendlyName;
            // The filter gets a colon appended, so a filter "Site" keeps a friendly name "Site:Op"
            // but drops "SiteB:Op". The result can be empty if no name matches.
            if (certificates.Count() > 1 && !string.IsNullOrWhiteSpace(certNameFilter))
            {
               Trace.WriteLine(System.Diagnostics.TraceLevel.Verbose, "More than 1 BACnet/SC certificate was found, filtering based on friendly name '" + certNameFilter + "'", nameof(CertificateLookup), nameof(FindCurrentBacnetSCCertificatesFromConfiguration));

               // We will always add the colon for the expected filter format
               return certificates.Where(cert => cert.FriendlyName.StartsWith(certNameFilter + ":", StringComparison.InvariantCultureIgnoreCase));
            }
            else
            {
               // Reached with zero certificates, or with several and no friendly-name filter, in
               // which case all of them are returned.
               return certificates;
            }
         }
         else
         {
            string path = Configuration.SCCertificatePath;
            if (!string.IsNullOrWhiteSpace(path))
            {
               // The stream stays open only until the wrapper has produced the certificate, and
               // this single file-based certificate is the whole result.
               using (FileStream certificateStream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.Read))
               {
                  X509CertificateWrapper certificateWrapper = new X509CertificateWrapper(certificateStream);
                  return new X509Certificate2[] { certificateWrapper.AsX509Certificate2() };
               }
            }
            else
            {
               Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, "Could not determine method for finding BACnet/SC certificates", nameof(CertificateLookup), nameof(FindCurrentBacnetSCCertificatesFromConfiguration));
               return Enumerable.Empty<X509Certificate2>();
            }
         }
      }

      internal static IEnumerable<X509Certificate2> FindCurrentBACnetSCCertificatesFromStore(string storeName)
      {
         // Keeps only entries with a private key, so a public-only certificate in the store never
         // counts toward the single-certificate check above.
         return CertificateUtils.FindCurrentCertificatesFromStore(storeName, StoreLocation.CurrentUser)
            .Where(cert => cert.HasPrivateKey);
      }


      /// <summary>
      /// Will return certificates that can theoretically be used to issue the given certificate. The certificates are filtered manually to bypass
      /// anomalies in <see cref="X509Store.Certificates"/>, such as .NET 4.7.2 failing on certificates it cannot create <see cref="RNGCryptoServiceProvider"/>
      /// for, which stops the whole find operation from completing.
      /// </summary>
      public static IEnumerable<X509Certificate2> FindIssuerCertificatesFromConfiguration(X509Certificate2 operationalCertificate)
      {
         X509Certificate2 ReadCertificateFromFile(string filePath)
         {
            using (FileStream stream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
               return new X509CertificateWrapper(stream).AsX509Certificate2();
            }
         }

         // Passing false as validOnly means no chain is built. Certificates are kept when their
         // validity window contains the local current time, and then only if their key usage
         // includes KeyCertSign.
         X509Certificate2Collection FilterValidCertificates(X509Certificate2Collection certificates)
         {
            return certificates
               .Find(X509FindType.FindByTimeValid, DateTime.Now, false)
               .Find(X509FindType.FindByKeyUsage, X509KeyUsageFlags.KeyCertSign, false);
         }

         string store = Configuration.SCCertificateStore;
         X509Certificate2Collection allCertificates = null;
         if (!string.IsNullOrWhiteSpace(store))
         {
            using (X509Store x509Store = new X509Store(store, StoreLocation.CurrentUser))
            {
               x509Store.Open(OpenFlags.ReadOnly);
               allCertificates = FilterValidCertificates(x509Store.Certificates);
            }
         }
         else
         {
            IEnumerable<string> paths = Configuration.SCIssuerCertificatePaths;
            if (paths.Any())
            {
               allCertificates = new X509Certificate2Collection();
               foreach (string path in paths)
               {
                  // A directory is searched recursively and every file in it is read as a
                  // certificate. A file path is read directly, and anything else is logged and
                  // skipped.
                  if (Directory.Exists(path))
                  {
                     foreach (string filePath in Directory.EnumerateFiles(path, "*", SearchOption.AllDirectories))
                     {
                        allCertificates.Add(ReadCertificateFromFile(filePath));
                     }
                  }
                  else if (File.Exists(path))
                  {
                     allCertificates.Add(ReadCertificateFromFile(path));
                  }
                  else
                  {
                     Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, $"Could not read '{path}'", nameof(CertificateLookup), nameof(FindIssuerCertificatesFromConfiguration));
                  }
               }

               // If no path resolved, the collection is empty rather than null, so the method
               // returns an empty result without the warning below.
               allCertificates = FilterValidCertificates(allCertificates);
            }
         }
         if (allCertificates != null)
         {
            // Certificates whose subject key identifier equals the operational certificate's
            // authority key id come first, and Union appends the rest without duplicates. For
            // example, with a cap of 2 and a match B among A, B, C, the result is B then A.
            return allCertificates.Find(X509FindType.FindBySubjectKeyIdentifier, operationalCertificate.GetAuthorityKeyId(), false).OfType<X509Certificate2>()
               .Union(allCertificates.OfType<X509Certificate2>())
               .Take(Configuration.MaxBACnetSCIssuerCertificates);
         }
         Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, $"Could not determine method to find an issuer certificate", nameof(CertificateLookup), nameof(FindIssuerCertificatesFromConfiguration));
         return Enumerable.Empty<X509Certificate2>();
      }
   }
}
