using System;
using System.Collections.Generic;
using System.Linq;
using System.IO.Compression;
using System.Text.RegularExpressions;
using System.IO;
using Microsoft.Win32;
using System.Windows.Documents;

namespace PackageImporter
{
    /// <summary>
    /// Handles the piece of opening .jcpkg files and handling all the file move logic.
    /// </summary>
    public class Importer
    {
        /// <summary>
        /// Both events are raised from ImportPackage without a null check, so each needs a
        /// subscriber before ImportPackage runs.
        /// </summary>
        public event EventHandler<FinishedEventArgs> Finished;
        public event EventHandler<ExceptionEventArgs> Exception;

        public bool IsPackageInstalled { get; private set; }
        /// <summary>
        /// Matches the first run of 18 digits in a file name. The largest 18-digit value is below
        /// long.MaxValue, so long.Parse cannot overflow.
        /// </summary>
        readonly Regex timestampRegex = new Regex("[0-9]{18}");

        private string packageFile;
        private string fcpPath;
        private string rmpPath;
        private string bundlePath;
        private Log log;

        private List<IPackage> packages;

        public Importer(string packageFile, Log log)
        {
            this.packageFile = packageFile;
            this.log = log;
            this.packages = new List<IPackage>();
            // Each root path comes from the registry. A missing or blank value, or one that is not
            // already a full, normalized path, falls back to the fixed default.
            this.fcpPath = (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Dranotra Controls\Garvevex\FieldControllerPackages", "PackagesPath", null);
            if (string.IsNullOrWhiteSpace(fcpPath) || fcpPath != Path.GetFullPath(fcpPath))
                fcpPath = @"C:\ProgramData\Dranotra Controls\GarvevexIII\Field Controller Packages";
            this.rmpPath = (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Dranotra Controls\CCTRMP", "RMPPackagePath", null);
            if (string.IsNullOrWhiteSpace(rmpPath) || rmpPath != Path.GetFullPath(rmpPath))
                rmpPath = @"C:\ProgramData\Dranotra Controls\GarvevexIII\CCT\Release Mode Packages";
            this.bundlePath = (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Dranotra Controls\Garvevex\ToolsBundles", "BundlesPath", null);
            if (string.IsNullOrWhiteSpace(bundlePath) || bundlePath != Path.GetFullPath(bundlePath))
                bundlePath = @"C:\ProgramData\Dranotra Controls\GarvevexIII\Packages";
            string name = Path.GetFileNameWithoutExtension(packageFile);
            // Left open for the Importer's lifetime, because ArchivePackage entries read from this
            // archive when Import runs.
            Stream stream = new FileStream(packageFile, FileMode.Open, FileAccess.Read);

            // The outer file is queued for a whole copy only when it holds a meta.xml entry;
            // otherwise only its nested packages and bundles are queued.
            IPackage jcpkg = new FilePackage(packageFile);

            EvaluatePackage(stream, name, jcpkg);

            // Installed only when every destination already exists, so an archive that yields no
            // packages counts as installed.
            IsPackageInstalled = true;
            foreach (var package in packages)
            {
                if (!File.Exists(package.Destination))
                {
                    IsPackageInstalled = false;
                }
            }
        }

        /// <summary>
        /// Collects what to import from one archive level. Every .bundle entry goes to the bundle
        /// folder. With meta.xml the archive itself is queued by its type; without it each .jcpkg
        /// or .zip entry is read as an archive and evaluated the same way.
        /// </summary>
        private void EvaluatePackage(Stream archiveStream, string name, IPackage package)
        {
            ZipArchive archive = new ZipArchive(archiveStream);

            foreach (var file in archive.Entries)
            {
                // Bundles are collected at every nesting level, whether or not this level has
                // meta.xml.
                if (file.Name.EndsWith(".bundle")) {
                    IPackage bundle = new ArchivePackage(file);
                    bundle.Destination = Path.Combine(bundlePath, file.Name);
                    packages.Add(bundle);
                }
            }

            // Matched by entry Name, so a meta.xml inside any folder of the archive counts, and
            // the first one found is used.
            if (archive.Entries.Where(x => x.Name == "meta.xml").Any())
            {
                // Get the meta file data
                Stream metaFileStream = archive.Entries.Where(x => x.Name == "meta.xml").First().Open();
                string metaFileData = new StreamReader(metaFileStream).ReadToEnd();

                // Get the name
                Regex nameRegex = new Regex("<Name>([\\S]+)<\\/Name>");
                Match nameMatch = nameRegex.Match(metaFileData);

                // Get the build number
                Regex buildRegex = new Regex(@"<BuildNumber>(\d+\.\d+.\d+.\d+)<\/BuildNumber>");
                Match buildMatch = buildRegex.Match(metaFileData);
                // A missing or unparsable BuildNumber throws here and aborts the whole import
                // before any file is copied.
                Version buildNumber = new Version(buildMatch.Groups[1].Value);

                // Get the package type
                Regex typeRegex = new Regex("<Type>([\\S]+)<\\/Type>");
                Match typeMatch = typeRegex.Match(metaFileData);
                string type = typeMatch.Groups[1].Value;

                // Make destination path based on package type
                package.Destination = type == "ReleaseMode" ? Path.Combine(rmpPath, name + ".zip") : Path.Combine(fcpPath, name + ".zip");
                packages.Add(package);
            }
            else
            {
                foreach (var file in archive.Entries)
                {
                    if (file.Name.EndsWith(".jcpkg") || file.Name.EndsWith(".zip"))
                    {
                        Stream subArchiveStream = file.Open();
                        IPackage subArchive = new ArchivePackage(file);
                        // Removes both extensions wherever they occur in the name, e.g. "a.jcpkg"
                        // gives "a".
                        string subArchiveName = file.Name.Replace(".jcpkg", "").Replace(".zip", "");
                        EvaluatePackage(subArchiveStream, subArchiveName, subArchive);
                    }
                }
            }
        }

        /// <summary>
        /// Checks and deletes older packages with the same name as the package to be extracted
        /// from the directory where the package is to be extracted. It does not delete the package
        /// to be imported in the destination directory in case it's newer package.
        /// </summary>
        /// <returns>Returns true if no existing package is newer than the package to be imported</returns>
        private bool DeleteOlderPackages(string directory, IPackage package)
        {
            // Compared by file name only, so versions are matched within the destination folder
            // alone.
            PackageNameParts packageNameParts = GetPackageNameParts(Path.GetFileName(package.Destination));
            if (!packageNameParts.Success)
            {
                // Cannot determine non time-stamped name of the package. Skip checking
                // existing packages in the direcory.
                return true;
            }

            // Every file in the folder is checked, including one already at Destination, which is
            // deleted when its timestamp is equal.
            string[] files = Directory.GetFiles(directory);
            // True means go ahead with the import; it turns false once any matching file carries a
            // later timestamp.
            bool foundNewerPackage = true;

            // Check other files in the destination directory
            foreach (string file in files)
            {
                PackageNameParts nameParts = GetPackageNameParts(Path.GetFileName(file));
                if (!nameParts.Success)
                {
                    // Cannot determine non time-stamped name of the package. Ignore the file.
                    continue;
                }

                // Check the non time-stamped name of the files
                if (packageNameParts.NameNoTimestamp("X") != nameParts.NameNoTimestamp("X"))
                {
                    // Files are different
                    continue;
                }

                // Check the timestamp of the files
                if (packageNameParts.Timestamp >= nameParts.Timestamp)
                {
                    // Destination folder contains the same package or packages but with older timestamps
                    File.Delete(file);
                }
                else
                {
                    // Destination folder contains package that is newer than package that is getting imported
                    foundNewerPackage = false;
                }
            }

            return foundNewerPackage;
        }

        /// <summary>
        /// Gets the non time-stamped name and Timestamp of the give package
        /// </summary>
        private PackageNameParts GetPackageNameParts(string package)
        {
            // With a longer digit run, only its first 18 digits are used as the timestamp.
            Match match = timestampRegex.Match(package);
            if (!match.Success)
            {
                return new PackageNameParts() { Success = false };
            }

            string timestamp = match.Groups[0].Value;

            // Name keeps the full file name, timestamp included; NameNoTimestamp strips it when
            // comparing.
            return new PackageNameParts() { Success = true, Name = package, Timestamp = long.Parse(timestamp)};

        }

        /// <summary>
        /// The primary logic to unarchive and import the selected package to the correct directories.
        /// </summary>
        public void ImportPackage()
        {
            // Stops at the first failure. Files already imported stay, and Exception is raised
            // instead of Finished.
            try
            {
                // Import package contents one at a time
                foreach (var package in packages)
                {
                    // Create the destination directory if necessary
                    string destinationDirectory = Path.GetDirectoryName(package.Destination);
                    if (!Directory.Exists(destinationDirectory))
                    {
                        // Also creates any missing parent folders.
                        Directory.CreateDirectory(destinationDirectory);
                    }

                    // Delete older packages with the same non time-stamped names to avoid
                    // filling up the destination directories with older package files.
                    if (DeleteOlderPackages(destinationDirectory, package))
                    {
                        // Import the file
                        package.Import();
                    }
                }
                Finished.Invoke(this, new FinishedEventArgs(Path.GetFileName(packageFile)));
            }
            catch (Exception e)
            {
                Exception.Invoke(this, new ExceptionEventArgs(e));
            }
        }
    }
}
