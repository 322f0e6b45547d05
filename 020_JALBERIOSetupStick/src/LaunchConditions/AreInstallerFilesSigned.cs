/*
 * Decides whether the installer files listed for the bundle are present and carry consistent
 * signatures, and fails the launch otherwise. DetermineIfConditionIsMet resolves the folder and
 * checks the executable first through Get-AuthenticodeSignature in a shared PowerShell runspace.
 * It then walks the remaining names: Authenticode-style files go to the same check, and .pkg
 * archives go to a detached CMS check against a certificate embedded in the assembly. Both checks
 * feed shared state: a count of valid files, a list of unsigned names, reference certificates
 * taken from the first valid Authenticode file, and the error text. The final verdict compares
 * those tallies with the number of names that were expected.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Cert;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Operators;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Management.Automation;
using System.Management.Automation.Runspaces;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class AreInstallerFilesSigned : LaunchCondition
    {

        /// <summary>
        /// Holds the identifying fields of one certificate; the parameterless form leaves every
        /// field at its default so IsEmpty can mark that no reference has been captured yet.
        /// </summary>
        private class SignatureContainer
        {
            public SignatureContainer()
            {

            }

            public SignatureContainer(string issuerName, System.DateTime notAfter,
                System.DateTime notBefore, string subjectName, string thumbprint, string serialNumber)
            {
                IssuerName = issuerName;
                NotAfter = notAfter;
                NotBefore = notBefore;
                SubjectName = subjectName;
                Thumbprint = thumbprint;
                SerialNumber = serialNumber;
            }

            public string IssuerName { get; }
            public DateTime NotAfter { get; }
            public DateTime NotBefore { get; }
            public string SubjectName { get; }
            public string Thumbprint { get; }
            public string SerialNumber { get; }

            /// <summary>
            /// True only when every field is null, empty or the default DateTime, which is the
            /// state the parameterless constructor leaves. VerifyAuthenticodeSignature uses it to
            /// decide whether the current file supplies the reference certificates.
            /// </summary>
            public bool IsEmpty()
            {
                return string.IsNullOrEmpty(IssuerName) &&
                    NotAfter.Equals(default(DateTime)) &&
                    NotBefore.Equals(default(DateTime)) &&
                    string.IsNullOrEmpty(SubjectName) &&
                    string.IsNullOrEmpty(Thumbprint) &&
                    string.IsNullOrEmpty(SerialNumber);
            }
        }

        private class SignerSignature : SignatureContainer
        {
            public SignerSignature()
            {

            }

            public SignerSignature(string issuerName, System.DateTime notAfter,
                System.DateTime notBefore, string subjectName, string thumbprint, string serialNumber)
                : base(issuerName, notAfter, notBefore, subjectName, thumbprint, serialNumber)
            {

            }

            /// <summary>
            /// Matches only when obj's runtime type is exactly Signature, and then compares all six
            /// stored fields with that signature's signer certificate. Issuer and subject are
            /// compared as distinguished-name strings, so a certificate with the same names but a
            /// new serial or thumbprint does not match.
            /// </summary>
            public override bool Equals(object obj)
            {
                if (obj == null || !obj.GetType().Equals(typeof(Signature)))
                {
                    return false;
                }

                var compare = obj as Signature;
                if (IssuerName.Equals(compare.SignerCertificate.IssuerName.Name) &&
                    NotAfter.Equals(compare.SignerCertificate.NotAfter) &&
                    NotBefore.Equals(compare.SignerCertificate.NotBefore) &&
                    SubjectName.Equals(compare.SignerCertificate.SubjectName.Name) &&
                    Thumbprint.Equals(compare.SignerCertificate.Thumbprint) &&
                    SerialNumber.Equals(compare.SignerCertificate.SerialNumber))
                {
                    return true;
                }
                return false;
            }

            public override int GetHashCode()
            {
                return base.GetHashCode();
            }
        }

        private class TimeStamperSignature : SignatureContainer
        {
            public TimeStamperSignature()
            {

            }

            public TimeStamperSignature(string issuerName, System.DateTime notAfter,
                System.DateTime notBefore, string subjectName, string thumbprint, string serialNumber)
                : base(issuerName, notAfter, notBefore, subjectName, thumbprint, serialNumber)
            {

            }

            /// <summary>
            /// Makes the same six-field comparison as SignerSignature.Equals, but against the
            /// Signature's timestamp certificate, so a file matches only when both wrappers accept
            /// it.
            /// </summary>
            public override bool Equals(object obj)
            {
                if (obj == null || !obj.GetType().Equals(typeof(Signature)))
                {
                    return false;
                }

                var compare = obj as Signature;
                if (IssuerName.Equals(compare.TimeStamperCertificate.IssuerName.Name) &&
                    NotAfter.Equals(compare.TimeStamperCertificate.NotAfter) &&
                    NotBefore.Equals(compare.TimeStamperCertificate.NotBefore) &&
                    SubjectName.Equals(compare.TimeStamperCertificate.SubjectName.Name) &&
                    Thumbprint.Equals(compare.TimeStamperCertificate.Thumbprint) &&
                    SerialNumber.Equals(compare.TimeStamperCertificate.SerialNumber))
                {
                    return true;
                }
                return false;
            }

            public override int GetHashCode()
            {
                return base.GetHashCode();
            }
        }

        /// <summary>
        /// These are compared case-sensitively with FileInfo.Extension in the main loop, so only
        /// these exact lowercase forms route a file to a check. A found file that matches neither
        /// list is counted as neither valid nor unsigned.
        /// </summary>
        private readonly string[] authenticodeExtensions = new[] { ".exe", ".data" };
        private readonly string[] cmsExtensions = new[] { tarExtension };
        /// <summary>
        /// These names are skipped when INSTALLSTANDALONELINUXSERVICES is "1". An entry is skipped
        /// only when its lowercased text equals one of these strings exactly, wildcards included.
        /// </summary>
        private readonly string[] sideBySideUnnecessaryFiles = new[] { "garvevex_apps_installer*_prod*.pkg", "garvevex_hyperv_host*.pkg" };
        private const string tarExtension = ".pkg";
        private const string datExtension = ".dat";
        private const string linuxInstallerPrefix = "garvevex_apps_installer";
        private const string sigExtension = ".sig";
        /// <summary>
        /// Set on each failing path and returned through ExceptionMessage; it stays empty while
        /// every check passes.
        /// </summary>
        private string errorMessage;
        IEnvironment environment;
        IEngine engine;
        /// <summary>
        /// A mutable copy of the comma-separated names. The executable is removed after its check
        /// so the loop does not verify it a second time.
        /// </summary>
        List<string> listOfInstallerFileNames;
        /// <summary>
        /// Reference certificates taken from the first file whose Authenticode status is Valid;
        /// every later valid Authenticode file must match both.
        /// </summary>
        SignerSignature signerCertificate;
        TimeStamperSignature timeStamperCertificate;
        /// <summary>
        /// Raised once per file whose signature verifies, on either the Authenticode or the CMS
        /// path, and compared with the expected count at the end.
        /// </summary>
        int validFileCounter;
        List<string> unsignedFiles;

        public AreInstallerFilesSigned(ILog log, IEnvironment environment, IEngine engine, string listOfInstallerFileNames)
            : base(log)
        {
            this.errorMessage = string.Empty;
            this.environment = environment;
            this.engine = engine;
            // Split does not trim, so "a.exe, b.pkg" yields the entry " b.pkg" with a leading
            // space. Each entry is later used as a Directory.GetFiles search pattern.
            this.listOfInstallerFileNames = new List<string>(listOfInstallerFileNames.Split(','));
            this.signerCertificate = new SignerSignature();
            this.timeStamperCertificate = new TimeStamperSignature();
            this.validFileCounter = 0;
            this.unsignedFiles = new List<string>();
        }

        public override string ExceptionMessage => errorMessage;

        protected override bool DetermineIfConditionIsMet()
        {
            var runspace = RunspaceFactory.CreateRunspace();
            runspace.Open();

            // The expected total is taken before the executable is removed, so it includes the
            // executable.
            var installerFilesCount = listOfInstallerFileNames.Count();
            var directoryPath = string.IsNullOrEmpty(engine.StringVariables["RUNTIMEDIRECTORY"]) ?
                environment.RuntimeDirectory : engine.StringVariables["RUNTIMEDIRECTORY"];

            // Picks the first entry ending in ".exe" in any letter case; it is null when there is
            // none, which fails the condition below.
            var exeFile = listOfInstallerFileNames.FirstOrDefault(x => x.ToLowerInvariant().EndsWith(".exe"));
            try
            {
                if(string.IsNullOrEmpty(exeFile))
                {
                    log.LogMessage($"Executable file not found in directory '{directoryPath}'.");
                    errorMessage = Properties.Resources.NotAllInstallerFilesAreFound;
                    return false;
                }

                var filesFound = Directory.GetFiles(directoryPath, exeFile);
                if (!filesFound.Any())
                {
                    log.LogMessage($"Executable file '{exeFile}' not found in directory '{directoryPath}'.");
                    errorMessage = Properties.Resources.NotAllInstallerFilesAreFound;
                    return false;
                }

                var filePath = Path.Combine(directoryPath, Path.GetFileName(exeFile).ToLowerInvariant());

                // Checked before anything else so that the executable's certificates become the
                // reference for every later Authenticode file.
                if(!VerifyAuthenticodeSignature(exeFile, filePath, runspace))
                {
                    return false;
                }

                // If file is unsigned, there is no need to continue further application installer file checks
                if(unsignedFiles.Contains(exeFile))
                {
                    log.LogMessage($"Executable file '{exeFile}' is unsigned. No further installer file signature checks required.");
                    return true;
                }
            }
            catch (Exception e)
            {
                runspace.Close();
                log.LogMessage($"Exception raised for file name: {exeFile}. Exception: {e.Message}");
                errorMessage = Properties.Resources.NotAllInstallerFilesAreFound;
                return false;
            }

            //because the exe check succeeded, remove it from the list
            listOfInstallerFileNames.Remove(exeFile);

            // Example: with the list "setup.exe,a.pkg,b.txt" and setup.exe and a.pkg both signed,
            // the expected count is 3. The executable and a.pkg raise validFileCounter to 2. b.txt
            // is found but matches no extension list, so the final checks see 2 of 3 and report
            // missing files.
            foreach (var file in listOfInstallerFileNames)
            {
                var filePath = Path.Combine(directoryPath, Path.GetFileName(file).ToLowerInvariant());
                log.LogMessage($"Using file path for file signature check: {filePath}");
                try
                {
                    // In a side-by-side install the matching entries are dropped from the expected
                    // count, so their absence does not fail the check.
                    if(!string.IsNullOrEmpty(engine.StringVariables["INSTALLSTANDALONELINUXSERVICES"]) &&
                        engine.StringVariables["INSTALLSTANDALONELINUXSERVICES"] == "1" &&
                        sideBySideUnnecessaryFiles.Contains(file.ToLowerInvariant()))
                    {
                        log.LogMessage($"Side-by-side installation. '{file}' is not required.");
                        installerFilesCount--;
                        continue;
                    }

                    // Each entry is a search pattern; when it matches several files, only the
                    // first one returned is checked.
                    var files = Directory.GetFiles(directoryPath, file);
                    if (files.Any())
                    {
                        filePath = files[0];
                        var installerFileInfo = new FileInfo(filePath);
                        var extension = installerFileInfo.Extension;
                        if (authenticodeExtensions.Contains(extension))
                        {
                            if (!VerifyAuthenticodeSignature(file, filePath, runspace))
                            {
                                return false;
                            }
                        }
                        else if (cmsExtensions.Contains(extension))
                        {
                            // Exceptions from extraction, from hashing or from an unsupported
                            // digest algorithm propagate to the catch below and are reported as
                            // missing files.
                            if (!ExtractAndVerifyCmsSignature(filePath))
                            {
                                return false;
                            }
                        }
                    }
                    else
                    {
                        log.LogMessage($"No file with search pattern '{file}' found in directory '{directoryPath}'.");
                        errorMessage = Properties.Resources.NotAllInstallerFilesAreFound;
                        return false;
                    }
                }
                catch (Exception e)
                {
                    runspace.Close();
                    log.LogMessage($"Exception raised for file name: {filePath}. Exception: {e.Message}");
                    errorMessage = Properties.Resources.NotAllInstallerFilesAreFound;
                    return false;
                }
            }

            runspace.Close();

            // Passing requires every expected file to have verified; an unsigned file that is not
            // the executable can never reach this branch.
            if (validFileCounter == installerFilesCount)
            {
                log.LogMessage("All installer files are signed.");
                return true;
            }

            // Example: a signed executable plus an unsigned a.pkg gives 1 valid and 1 unsigned
            // against 2 expected, so this test is false and the message lists a.pkg as unsigned. A
            // missing or unmatched file instead leaves the sum short and selects the missing-files
            // message.
            if ((validFileCounter + unsignedFiles.Count) < installerFilesCount)
            {
                log.LogMessage("Not all of the installer files can be found.");
                errorMessage = Properties.Resources.NotAllInstallerFilesAreFound;
            }
            else
            {
                log.LogMessage("Not all files are either signed or unsigned.");
                errorMessage = string.Format(Properties.Resources.NotAllInstallerFilesAreSigned, string.Join(", ", unsignedFiles));
            }

            return false;
        }

        /// <summary>
        /// Runs Get-AuthenticodeSignature in the shared runspace and reads the first result as a
        /// Signature. A Valid status either captures the reference certificates (first valid file)
        /// or must match both of them, and then counts the file as valid. NotSigned records the
        /// entry name as unsigned and still returns true. Any other status, or a result that is not
        /// a Signature, fails with the file name in the message.
        /// </summary>
        private bool VerifyAuthenticodeSignature(string file, string filePath, Runspace runspace)
        {
            var pipeline = PowerShell.Create();
            pipeline.Runspace = runspace;
            var command = new System.Management.Automation.Runspaces.Command("Get-AuthenticodeSignature");
            command.Parameters.Add("FilePath", filePath);
            pipeline.Commands.AddCommand(command);

            var signature = pipeline.Invoke()[0].BaseObject as Signature;
            if ((signature?.Status.Equals(SignatureStatus.Valid)).GetValueOrDefault())
            {
                // Both references are empty only until the first valid file is seen, so they are
                // captured together from that file's signer and timestamp certificates.
                if (signerCertificate.IsEmpty() && timeStamperCertificate.IsEmpty())
                {
                    signerCertificate = new SignerSignature(signature.SignerCertificate.IssuerName.Name, signature.SignerCertificate.NotAfter,
                        signature.SignerCertificate.NotBefore, signature.SignerCertificate.SubjectName.Name, signature.SignerCertificate.Thumbprint,
                        signature.SignerCertificate.SerialNumber);

                    timeStamperCertificate = new TimeStamperSignature(signature.TimeStamperCertificate.IssuerName.Name, signature.TimeStamperCertificate.NotAfter,
                        signature.TimeStamperCertificate.NotBefore, signature.TimeStamperCertificate.SubjectName.Name,
                        signature.TimeStamperCertificate.Thumbprint, signature.TimeStamperCertificate.SerialNumber);
                }
                else
                {
                    if (!signerCertificate.Equals(signature) || !timeStamperCertificate.Equals(signature))
                    {
                        log.LogMessage($"{filePath} certificate comparison failure.");
                        errorMessage = Properties.Resources.NotAllInstallerFilesSignaturesMatch;
                        return false;
                    }
                }

                log.LogMessage($"{filePath} is signed.");
                validFileCounter++;
                return true;
            }
            else if ((signature?.Status.Equals(SignatureStatus.NotSigned)).GetValueOrDefault())
            {
                log.LogMessage($"{filePath} is not signed.");
                unsignedFiles.Add(file);
                return true;
            }

            log.LogMessage($"{filePath} signature status is neither valid nor unsigned.");
            errorMessage = string.Format(Properties.Resources.NotAllInstallerFilesAreSigned, file);
            return false;
        }

        /// <summary>
        /// Unpacks a .pkg into a fresh temporary folder, picks out its signature and payload, and
        /// verifies the payload against the embedded certificate. A missing or unreadable signature
        /// records the archive's file name as unsigned and returns true. A failed verification sets
        /// the error and returns false, and success counts the file as valid. The finally block
        /// deletes the folder whenever extraction reported one, including on the early return.
        /// </summary>
        private bool ExtractAndVerifyCmsSignature(string filePath)
        {
            byte[] signature;
            string tempFolder = null;
            bool result = false;

            try
            {
                // Inside the Linux package there is a package that needs to be extracted,
                // its signature verified.
                using(var extractedInputStream = ExtractContentAndSignature(filePath, out signature, out tempFolder))
                {
                    // A null signature covers both an archive with no .sig file and a .sig whose
                    // first line is not the BEGIN CMS marker.
                    if (signature == null)
                    {
                        log.LogMessage($"{filePath} is not signed.");
                        unsignedFiles.Add(Path.GetFileName(filePath));
                        return true;
                    }
                    else
                    {
                        result = VerifyDetachedCmsSignature(extractedInputStream, signature, GetCertificateResource());
                        if (!result)
                        {
                            log.LogMessage($"{filePath} signature is invalid.");
                            errorMessage = string.Format(Properties.Resources.NotAllInstallerFilesSignaturesMatch, filePath);
                        }
                        else
                        {
                            log.LogMessage($"{filePath} is signed.");
                            validFileCounter++;
                        }
                    }
                }
            }
            finally
            {
                if (!string.IsNullOrEmpty(tempFolder))
                {
                    Directory.Delete(tempFolder, true);
                }
            }

            return result;
        }

        /// <param name="inputStream">
        /// The stream for the content being signed.
        /// This is not the PKCS#7/CMS object, just the raw content.
        /// For a RSA public key, this would be the raw RSA key.
        /// </param>
        /// <param name="signature">
        /// The PKCS#7/CMS detached signature of the content.
        /// </param>
        /// <param name="certificateBytes">
        /// The raw data for the X.509v3 certificate containing the public key.
        /// The BouncyCastle API allow more advanced schemes where the certificate may not
        /// belong to the signer, but may relate to the certificate in another way.
        /// That flexibility is not needed, and would add complexity to the API.
        /// </param>
        private bool VerifyDetachedCmsSignature(Stream inputStream, byte[] signature, byte[] certificateBytes)
        {
            // Parses the detached signature and hashes the content with the digest algorithm named
            // by its first signer. It then rebuilds the signed data from that precomputed hash, so
            // each signer can be checked against the supplied certificate. The first signer that
            // verifies returns true. A CmsException from any signer returns false at once, and
            // false is also returned when no signer verifies.
            var decodedSig = new CmsSignedDataParser(signature);
            DerObjectIdentifier hashAlgorithm =
                decodedSig
                .GetSignerInfos()
                .GetAll()
                .First()
                .DigestAlgorithmID
                .Algorithm;


            // The hash is computed once, with the first signer's algorithm, and reused for every
            // signer in the store.
            var defaultHash = CalculateStreamHash(inputStream, hashAlgorithm);
            var cmsSignedData = new CmsSignedData(defaultHash, signature);
            var signerInformationStore = cmsSignedData.GetSignerInfos();
            // Verification uses only this supplied certificate, not any certificates carried
            // inside the signature.
            var certificate = new X509Certificate(certificateBytes);
            var signerInformationVerifierInfo = new PkixSignerInformationVerifierProvider(certificate);

            foreach (SignerInformation singerInformation in signerInformationStore.GetAll())
            {
                try
                {
                    if (singerInformation.Verify(signerInformationVerifierInfo))
                        return true;
                }
                catch (CmsException e)
                {
                    log.LogMessage($"Signature validation error. Exception: {e.Message}");
                    return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Chooses SHA-256, SHA-384 or SHA-512 by comparing OID strings with the CMS constants,
        /// then hashes the stream from its current position to its end. It returns the digest keyed
        /// by that OID, the form CmsSignedData takes for detached content. Any other algorithm
        /// throws ArgumentException.
        /// </summary>
        private static IDictionary<DerObjectIdentifier, byte[]> CalculateStreamHash(Stream stream, DerObjectIdentifier hashAlgorithm)
        {
            HashAlgorithm hasher;
            if (hashAlgorithm.Id == CmsAlgorithm.Sha256.Id)
            {
                hasher = SHA256.Create();
            }
            else if (hashAlgorithm.Id == CmsAlgorithm.Sha384.Id)
            {
                hasher = SHA384.Create();
            }
            else if (hashAlgorithm.Id == CmsAlgorithm.Sha512.Id)
            {
                hasher = SHA512.Create();
            }
            else
            {
                throw new ArgumentException("hashAlgorithm must be CmsAlgorithm.Sha256, CmsAlgorithm.Sha384, or CmsAlgorithm.Sha512");
            }
            byte[] array = hasher.ComputeHash(stream);
            return new Dictionary<DerObjectIdentifier, byte[]>
            {
                { hashAlgorithm, array }
            };
        }

        /// <summary>
        /// Reads the certificate embedded in the assembly under a fixed manifest resource name and
        /// returns it as a byte array; the name must match the resource exactly.
        /// </summary>
        private static byte[] GetCertificateResource()
        {
            var assembly = Assembly.GetExecutingAssembly();
            var resourceName = "JALBERIO.Setup.Stick.Properties.garvevex-public-code-signing-v1.der";

            using (Stream resource = assembly.GetManifestResourceStream(resourceName))
            {
                using (var ms = new MemoryStream())
                {
                    resource.CopyTo(ms);
                    return ms.ToArray();
                }
            }
        }

        /// <summary>
        /// Extracts the archive, then scans only the top level of the extraction folder. A file
        /// with the .sig extension supplies the signature, and a file that starts with the
        /// installer prefix or ends in .dat supplies the opened payload stream. When several files
        /// qualify, each later one replaces the earlier value, and either output may stay null.
        /// extractFolder is set as soon as extraction returns, so the caller can delete it.
        /// </summary>
        private Stream ExtractContentAndSignature (string filePath, out byte[] signature, out string extractFolder)
        {
            Stream extractedFileStream = null;
            signature = null;
            extractFolder = ExtractTarGz(filePath);
            log.LogMessage($"Archive {filePath} extracted to temp folder {extractFolder}");

            string[] files = Directory.GetFiles(extractFolder);

            foreach (string file in files)
            {
                string fileName = Path.GetFileName(file);

                // Two files of interests: the signature and the Linux installer
                if (Path.GetExtension(fileName) == sigExtension)
                {
                    signature = PemEncodedCmsSignatureFileToBytes(file);
                }
                else if (fileName.StartsWith(linuxInstallerPrefix) || fileName.EndsWith(datExtension))
                {
                    extractedFileStream = File.OpenRead(file);
                }
            }

            return extractedFileStream;
        }

        /// <summary>
        /// A name ending in .pkg is read as a plain tar; any other name is unwrapped with GZip
        /// first and then read as tar. Both branches extract into a new unique folder under the
        /// temp path and return that folder.
        /// </summary>
        private static string ExtractTarGz(string gzArchiveName)
        {
            if (gzArchiveName.EndsWith(tarExtension))
            {
                using (FileStream fileStream = File.OpenRead(gzArchiveName))
                {
                    string tempDirectoryForExtraction = GetTempFolderGuid();
                    using (var extractedFile = ICSharpCode.SharpZipLib.Tar.TarArchive.CreateInputTarArchive(fileStream, Encoding.UTF8))
                    {
                        extractedFile.ExtractContents(tempDirectoryForExtraction);
                    }
                    return tempDirectoryForExtraction;
                }
            }
            else
            {
                using (FileStream fileStream = File.OpenRead(gzArchiveName))
                using (var zipFile = new ICSharpCode.SharpZipLib.GZip.GZipInputStream(fileStream))
                {
                    string tempDirectoryForExtraction = GetTempFolderGuid();
                    using (var extractedFile = ICSharpCode.SharpZipLib.Tar.TarArchive.CreateInputTarArchive(zipFile, Encoding.UTF8))
                    {
                        extractedFile.ExtractContents(tempDirectoryForExtraction);
                    }
                    return tempDirectoryForExtraction;
                }
            } 
        }

        /// <summary>
        /// Draws new GUIDs until the path names neither an existing folder nor an existing file, so
        /// extraction never reuses an existing path.
        /// </summary>
        private static string GetTempFolderGuid()
        {
            string tempDirectoryForExtraction = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            while (Directory.Exists(tempDirectoryForExtraction) || File.Exists(tempDirectoryForExtraction))
            {
                tempDirectoryForExtraction = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            }
            return tempDirectoryForExtraction;
        }

        /// <summary>
        /// The first line must be exactly "-----BEGIN CMS-----", otherwise null is returned. The
        /// following lines are joined without separators until "-----END CMS-----" or the end of
        /// the file, then decoded as Base64. For example, lines "ab" and "cd" give the text "abcd"
        /// before decoding, and invalid Base64 throws FormatException.
        /// </summary>
        private static byte[] PemEncodedCmsSignatureFileToBytes(string filePath)
        {
            var lines = File.ReadAllLines(filePath);
            if (lines.Length == 0 || lines[0] != $"-----BEGIN CMS-----")
            {
                return null;
            }

            var stringbuilder = new StringBuilder();
            for (int i = 1; i < lines.Length; i++)
            {
                if (lines[i] == $"-----END CMS-----")
                {
                    break;
                }

                stringbuilder.Append(lines[i]);
            }

            return Convert.FromBase64String(stringbuilder.ToString());
        }
    }
}
