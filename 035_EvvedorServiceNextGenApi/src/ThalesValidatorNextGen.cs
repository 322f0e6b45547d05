/*
 * Checks that three named DLLs in the NextGenService folder under a given path are present and
 * carry an acceptable Authenticode signature. ValidateThalesLibraries matches files by exact name,
 * asks HasValidSignature about each match and counts the successes. It passes only when that count
 * equals the number of names. HasValidSignature accepts a file when the signer's issuer name
 * equals a fixed string and a certificate with a fixed thumbprint appears in the chain built from
 * the signer.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using Evvedor.Service.NextGen.LicenseStore.Implementation;
namespace Evvedor.Service.NextGen.Api
{
    internal class ThalesValidatorNextGen
    {
        /// <summary>
        /// Method for verifying the certificates.
        /// </summary>
        /// <param name="installedPath"></param>
        /// <returns></returns>
        internal static bool ValidateThalesLibraries(string installedPath)
        {

            IEnumerable<string> thumbprint = new List<string> { "lsapiw64.dll", "lsdcod64.dll", "lsinit64.dll" };
            // A missing folder validates nothing (the host only logs an exception thrown here and runs on).
            string[] files = Directory.Exists(Path.Combine(installedPath, "NextGenService")) ? Directory.GetFiles(Path.Combine(installedPath, "NextGenService"), "*.dll") : Array.Empty<string>();

            // Example: all three files found and valid gives a count of 3 and true; a missing file
            // or a bad signature leaves 2 or fewer and false.
            int count = 0;

            foreach (string fileName in thumbprint)
            {

                foreach (var dll in files)
                {
                    var flag = false;
                    FileInfo fileInfo = new FileInfo(dll);

                    // The name comparison is ordinal and case-sensitive, and an invalid signature
                    // ends the search for that name without counting it.
                    if (fileInfo.Name == fileName)
                    {
                        if (!HasValidSignature(dll))
                        {
                            flag = true;
                            break;
                        }
                        else
                        {
                            count++;
                        }
                    }
                    if (flag)
                    {
                        break;
                    }
                }

            }

            if (thumbprint.Count() == count)
            {
                return true;
            }
            else
            {
                return false;
            }

        }
        /// <summary>
        /// Method to verify certificate information of thales dll war filr.
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        private static bool HasValidSignature(string fileName)
        {
            try
            {
                // CreateFromSignedFile throws for an unsigned file, and the catch below turns that
                // into false.
                X509Certificate2 cert = new(X509Certificate.CreateFromSignedFile(fileName));
                string test = cert.GetNameInfo(X509NameType.SimpleName, false);
                string certThumpPrint = cert.Thumbprint;
                bool certificateIssuer = cert.IssuerName.Name.ToString().ToLower().Equals("CN=DigiCert Trusted G4 Code Signing RSA4096 SHA384 2021 CA1, O=\"DigiCert, Inc.\", C=US".ToLower());

                // The chain allows an unknown root and skips revocation checks, so building it
                // needs no network access; only the elements it collects are inspected below.
                X509Chain ch = new()
                {
                    ChainPolicy =
                    {
                        VerificationFlags = X509VerificationFlags.AllowUnknownCertificateAuthority,
                        RevocationFlag = X509RevocationFlag.ExcludeRoot,
                        RevocationMode = X509RevocationMode.NoCheck,
                        VerificationTime = DateTime.Now,
                        UrlRetrievalTimeout = new TimeSpan(0, 0, 0),
                        ExtraStore = { cert }
                    }
                };

                ch.Build(cert);

                var match = ch.ChainElements.Cast<X509ChainElement>().Any(x => x.Certificate.Thumbprint.ToLower() == "461d54fcb31f9d72d781847c273c94260ed3ce1a");
                // Both conditions must hold, and & on two bools gives the same result as && here.
                return (certificateIssuer & match);
            }
            catch (Exception)
            {
                return false;
            }

        }
    }
}
