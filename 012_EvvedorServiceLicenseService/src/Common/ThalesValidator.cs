/*
 * Checks that six named DLLs sit beside the entry assembly, each with a signer certificate that
 * passes an issuer-name and chain-thumbprint test. ValidateThalesLibraries lists the folder's DLLs
 * and calls HasValidSignature on each one whose name matches, counting passes. It returns true
 * only when every required name was found and passed. Any exception in the signature check counts
 * as a failure.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography.X509Certificates;

namespace Evvedor.Service.LicenseService.Common
{
    internal class ThalesValidator
    {
        internal static bool ValidateThalesLibraries()
        {

            var files = new List<string>() {
                "lsapiw64.dll",
                "lsdcod64.dll",
                "lsinit64.dll",
                "SentinelRMSCore.dll",
                "SentinelRMSDecode.dll",
                "SentinelRMSInit.dll"
            };
            // Searches only the entry assembly's own folder, not its subfolders.
            var dllFiles = Directory.GetFiles(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "*.dll");


            int validated = 0;
            foreach (var thalesDll in files)
            {
                foreach (var ourDll in dllFiles)
                {
                    // String equality here is case-sensitive, so a file whose name differs only in
                    // case is not counted.
                    if (new FileInfo(ourDll).Name == thalesDll)
                    {
                        if (HasValidSignature(ourDll))
                            validated++;
                        else
                            break;
                    }
                }
            }
            // A missing file adds nothing to the count. For example, five of six found gives 5 !=
            // 6, so the result is false.
            return files.Count() == validated;
        }

        private static bool HasValidSignature(string fileName)
        {
            try
            {
                // Reads the signer certificate from the file's signature. An unsigned file throws
                // here, which ends in false.
                var x509cert = new X509Certificate2(X509Certificate.CreateFromSignedFile(fileName));
                var namespaceInfo = x509cert.GetNameInfo(X509NameType.SimpleName, false);
                var thumbprint = x509cert.Thumbprint;
                // Both sides are lowercased, so case is ignored, but the distinguished-name text
                // and its order must match exactly.
                var isSignedByDigiCert =
                       x509cert.IssuerName.Name.ToString().ToLower().Equals("CN=DigiCert Trusted G4 Code Signing RSA4096 SHA384 2021 CA1, O=\"DigiCert, Inc.\", C=US".ToLower());

                // The policy accepts an unknown root, skips revocation and allows no time for URL
                // retrieval, so the chain is built from local stores plus this certificate.
                var chain = new X509Chain
                {
                    ChainPolicy =
                   {
                       VerificationFlags = X509VerificationFlags.AllowUnknownCertificateAuthority,
                       RevocationFlag = X509RevocationFlag.ExcludeRoot,
                       RevocationMode = X509RevocationMode.NoCheck,
                       VerificationTime = DateTime.Now,
                       UrlRetrievalTimeout = new TimeSpan(0, 0, 0),
                       ExtraStore =
                       {
                           x509cert
                       }
                   }
                };

                // The result of Build is ignored; only the chain elements it gathered are
                // inspected next.
                chain.Build(x509cert);
                var checkThumbprints = chain.ChainElements.Cast<X509ChainElement>().Any(x =>
                {
                    // Passes if any chain element, including the signer certificate itself, has
                    // this fixed thumbprint.
                    return x.Certificate.Thumbprint.ToLower() == "461d54fcb31f9d72d781847c273c94260ed3ce1a";
                });

                return isSignedByDigiCert && checkThumbprints;
            }
            catch (Exception)
            {
            }

            return false;
        }
    }
}
