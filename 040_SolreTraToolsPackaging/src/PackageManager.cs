using SolreTra.Tools.Packaging.Bundles;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SolreTra.Tools.Packaging
{
    using System;
    using System.Threading;
    using SolreTra.Tools.Useful.Collections;

    /// <summary>
    /// Represents an object that manages all package related loading tasks.
    /// </summary>
    public class PackageManager : ICertificateSource
    {
        private static string DefaultLocation => Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "SolreTra", "GarvevexIII");

        /// <summary>
        /// Gets the default packages path.
        /// </summary>
        public static string DefaultPackagesLocation => Path.Combine(DefaultLocation, "Packages");

        /// <summary>
        /// Gets the default certificates path.
        /// </summary>
        public static string DefaultCertificatesLocation => Path.Combine(DefaultLocation, "Package Certificates");

        /// <summary>
        /// Recursion is allowed because the Packages and Features collections share this lock, and
        /// Package is built with this manager as its certificate source while the write lock is
        /// held. Certificate reads from inside that constructor re-enter the lock.
        /// </summary>
        internal readonly ReaderWriterLockSlim packageManagerLock = new ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion);
        internal readonly BidirectionalDictionary<string, string> pathToCertificateLookup = new BidirectionalDictionary<string, string>(null, null);
        private readonly HashSet<string> loadedPackagesBySignature = new HashSet<string>();

        private List<RsaCertificate> Certificates { get; } = new List<RsaCertificate>();

        /// <summary>
        /// Gets all loaded packages.
        /// </summary>
        public VersionedCollection<string, Package> Packages { get; }

        /// <summary>
        /// Gets all loaded features.
        /// </summary>
        public VersionedCollection<string, Feature> Features { get; }

        IEnumerable<ICertificate> ICertificateSource.Certificates
        {
            get
            {
                this.packageManagerLock.EnterReadLock();

                try
                {
                    // ToArray copies the list while the read lock is held. Callers can enumerate
                    // the copy after the lock is released without racing later loads or unloads.
                    return this.Certificates.Select(s => (ICertificate)s).ToArray();
                }
                finally
                {
                    this.packageManagerLock.ExitReadLock();
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PackageManager"/> class.
        /// </summary>
        public PackageManager()
        {
            // Both collections are given the manager's lock, so their own reads and writes are
            // ordered with the load and unload methods here.
            this.Packages = new VersionedCollection<string, Package>(this.packageManagerLock);
            this.Features = new VersionedCollection<string, Feature>(this.packageManagerLock);
        }

        /// <summary>
        /// Installs a package or certificate at the selected file path.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        public static void InstallPackageOrCertificate(string filePath)
        {
            InstallPackageOrCertificate(() => File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Read));
        }

        /// <summary>
        /// Installs a package or certificate from the callback stream.
        /// </summary>
        /// <param name="streamProvider">The callback which opens a stream to the package or certificate.</param>
        public static void InstallPackageOrCertificate(Func<Stream> streamProvider)
        {
            // Check if the stream is a certificate.
            var isCertificate = false;
            // The first 11 characters decide the type: a stream that starts with exactly
            // "Identifier:" is treated as a certificate, and anything else, including a shorter
            // stream, as a package. The provider is called again later, so it must return a fresh
            // stream from the start on every call.
            string content = "Identifier:";

            // Disposing the StreamReader also disposes the stream it reads, so this probe leaves
            // no stream open.
            using (var streamReader = new StreamReader(streamProvider()))
            {
                var buffer = new char[content.Length];
                var read = streamReader.ReadBlock(buffer, 0, buffer.Length);

                if (read == content.Length && content == new String(buffer))
                {
                    isCertificate = true;
                }
            }

            // Install the corresponding file.
            if (isCertificate)
            {
                PackageManager.InstallCertificate(streamProvider);
            }
            else
            {
                PackageManager.InstallPackage(streamProvider);
            }
        }

        private static void InstallPackage(Func<Stream> streamProvider)
        {
            // The package is parsed here before anything is written, so unreadable input throws
            // and leaves the packages folder untouched. The provider is called a second time below
            // to copy the raw bytes.
            var package = new Package(streamProvider, null);

            // The file name is built from the identifier's unique entry values, ordered by key and
            // joined with '-', followed by the invariant-culture timestamp. For example, entries
            // {b:"x", a:"y"} give "y-x-<timestamp>.bundle". The same identifier and timestamp
            // always give the same name.
            string packageName = string.Join("-", package.Identifier.UniqueEntries.OrderBy(entry => entry.Key).Select(entry => entry.Value));
            string timestamp = package.Timestamp.ToString(System.Globalization.CultureInfo.InvariantCulture);

            var packageFileName = packageName + "-" + timestamp + ".bundle";
            // An identifier value containing path parts such as "..\" would otherwise let the file
            // land outside the packages folder. CombineWithinFolder throws in that case, before
            // any directory or file is created.
            var packageFilePath = PackageManager.CombineWithinFolder(PackageManager.DefaultPackagesLocation, packageFileName);

            if (!Directory.Exists(PackageManager.DefaultPackagesLocation))
            {
                Directory.CreateDirectory(PackageManager.DefaultPackagesLocation);
            }

            // FileMode.Create overwrites an existing file with the same name, so installing the
            // same identifier and timestamp again replaces the earlier copy.
            using (var targetStream = File.Open(packageFilePath, FileMode.Create, FileAccess.Write, FileShare.None))
            using (var sourceStream = streamProvider())
            {
                sourceStream.CopyTo(targetStream);
            }
        }

        private static void InstallCertificate(Func<Stream> streamProvider)
        {
            var rsaCertificate = RsaCertificate.Import(streamProvider());

            // The identifier is lowercased and its spaces become hyphens. For example, "Main Root"
            // becomes "main-root.public.cert". Two identifiers that differ only in case or in
            // spaces versus hyphens map to the same file, and the later one overwrites the
            // earlier.
            var cerFileName = rsaCertificate.Identifier.ToLower().Replace(' ', '-') + ".public.cert";
            var cerFilePath = PackageManager.CombineWithinFolder(PackageManager.DefaultCertificatesLocation, cerFileName);

            if (!Directory.Exists(PackageManager.DefaultCertificatesLocation))
            {
                Directory.CreateDirectory(PackageManager.DefaultCertificatesLocation);
            }

            using (var targetStream = File.Open(cerFilePath, FileMode.Create, FileAccess.Write, FileShare.None))
            {
                rsaCertificate.Export(targetStream, false);
            }
        }

        /// <summary>
        /// Both paths are made absolute before comparing, so relative segments are resolved first.
        /// The trailing separator on the prefix stops a sibling folder from passing the check:
        /// "C:\Data\Packages2\x" does not start with "C:\Data\Packages\". The comparison is
        /// ordinal, so it is case-sensitive.
        /// </summary>
        private static string CombineWithinFolder(string folder, string fileName)
        {
            var folderFullPath = Path.GetFullPath(folder);
            var fullPath = Path.GetFullPath(Path.Combine(folderFullPath, fileName));
            var prefix = folderFullPath.EndsWith(Path.DirectorySeparatorChar.ToString()) ? folderFullPath : folderFullPath + Path.DirectorySeparatorChar;

            if (!fullPath.StartsWith(prefix, StringComparison.Ordinal))
            {
                throw new InvalidOperationException($"File name '{fileName}' does not resolve to a location inside '{folderFullPath}'.");
            }

            return fullPath;
        }

        /// <summary>
        /// Loads a certificate from a path.
        /// </summary>
        /// <param name="path">The path to the certificate file.</param>
        /// <returns>The loaded certificate.</returns>
        public virtual ICertificate LoadCertificate(string path)
        {
            using (var fileStream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                // The certificate is parsed before the lock is taken, so a slow or failing import
                // never blocks other threads.
                var cert = RsaCertificate.Import(fileStream);

                this.packageManagerLock.EnterWriteLock();

                try
                {
                    // Identifiers must be unique among loaded certificates. A duplicate throws and
                    // leaves both the list and the path lookup unchanged.
                    if (this.Certificates.Any(x => x.Identifier == cert.Identifier))
                    {
                        throw new InvalidOperationException($"Certificate with identifier '{cert.Identifier}' has already been loaded.");
                    }

                    this.Certificates.Add(cert);
                    // Only this overload records a path. A certificate loaded from a stream cannot
                    // be found by UnloadCertificateByPath.
                    this.pathToCertificateLookup.Add(path, cert.Identifier);
                }
                finally
                {
                    this.packageManagerLock.ExitWriteLock();
                }

                return cert;
            }
        }

        /// <summary>
        /// Loads a certificate from a stream.
        /// </summary>
        /// <param name="stream">The file stream to the certificate.</param>
        /// <returns>The loaded certificate.</returns>
        public ICertificate LoadCertificate(Stream stream)
        {
            var cert = RsaCertificate.Import(stream);

            this.packageManagerLock.EnterWriteLock();

            try
            {
                if (this.Certificates.Any(x => x.Identifier == cert.Identifier))
                {
                    throw new InvalidOperationException($"Certificate with identifier '{cert.Identifier}' has already been loaded.");
                }

                this.Certificates.Add(cert);
            }
            finally
            {
                this.packageManagerLock.ExitWriteLock();
            }

            return cert;
        }

        /// <summary>
        /// Unloads a certificate by it's identifier.
        /// </summary>
        /// <param name="identifier">The identifier of the certificate to unload.</param>
        /// <returns>A boolean indicating if the certificate was unloaded.</returns>
        public virtual bool UnloadCertificateByIdentifier(string identifier)
        {
            this.packageManagerLock.EnterWriteLock();

            try
            {
                var target = this.Certificates.FirstOrDefault(x => x.Identifier == identifier);

                if (target != null)
                {
                    // The path mapping is removed through the reverse view, so the
                    // identifier-to-path pair is dropped together with the certificate.
                    if (this.pathToCertificateLookup.Reverse.Keys.Contains(identifier))
                    {
                        this.pathToCertificateLookup.Reverse.Keys.Remove(identifier);
                    }

                    return this.Certificates.Remove(target);
                }
            }
            finally
            {
                this.packageManagerLock.ExitWriteLock();
            }

            return false;
        }

        /// <summary>
        /// Unloads a certificate by it's path.
        /// </summary>
        /// <param name="path">The path of the certificate to unload.</param>
        /// <returns>A boolean indicating if the certificate was unloaded.</returns>
        public virtual bool UnloadCertificateByPath(string path)
        {
            this.packageManagerLock.EnterWriteLock();

            try
            {
                // An unknown path returns false without changing anything.
                if (!this.pathToCertificateLookup.Forward.Keys.Contains(path))
                {
                    return false;
                }

                var identifier = this.pathToCertificateLookup.Forward[path];
                var target = this.Certificates.FirstOrDefault(x => x.Identifier == identifier);

                if (target != null)
                {
                    this.pathToCertificateLookup.Forward.Keys.Remove(path);
                    return this.Certificates.Remove(target);
                }
            }
            finally
            {
                this.packageManagerLock.ExitWriteLock();
            }

            return false;
        }

        /// <summary>
        /// Loads a package from a path.
        /// </summary>
        /// <param name="path">The path to the package file.</param>
        /// <returns>A boolean indicating if the package was loaded successfully.</returns>
        public virtual bool LoadPackage(string path)
        {
            return this.LoadPackage(() => new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read), path);
        }

        /// <summary>
        /// Loads a package from a callback stream.
        /// </summary>
        /// <param name="openPackageStreamCallback">The callback function that opens a package stream.</param>
        /// <returns>A boolean indicating if the package was loaded successfully.</returns>
        public bool LoadPackage(Func<Stream> openPackageStreamCallback)
        {
            return this.LoadPackage(openPackageStreamCallback, null);
        }

        /// <summary>
        /// Loads a package from a callback stream..
        /// </summary>
        /// <param name="openPackageStreamCallback">The callback function that opens a package stream.</param>
        /// <param name="path">The path which the package came from; may be assumed and not actually validated/matched to contents of package.</param>
        /// <returns>A boolean indicating if the package was loaded successfully.</returns>
        private bool LoadPackage(Func<Stream> openPackageStreamCallback, string path)
        {
            // Read the package's signature.
            var signature = BundleReader.ReadSignature(openPackageStreamCallback);

            this.packageManagerLock.EnterWriteLock();

            try
            {
                // A package whose signature is already loaded is skipped and reports false; it is
                // not treated as an error.
                if (this.loadedPackagesBySignature.Contains(signature))
                {
                    return false;
                }

                // With a path, the package is built from that path, which is what later lets
                // UnloadPackage find it by path. Packages loaded from a callback have no path to
                // match on.
                var package = path != null ? new Package(path, this) : new Package(openPackageStreamCallback, this);
                this.Packages.Add(package.Version, package);
                // The signature is recorded only after the package has been built and added. If
                // construction throws, the same package can be tried again later.
                this.loadedPackagesBySignature.Add(signature);

                foreach (var feature in package.Features)
                {
                    this.Features.Add(package.Version, feature);
                }
            }
            finally
            {
                this.packageManagerLock.ExitWriteLock();
            }

            return true;
        }

        /// <summary>
        /// Unloads a package with the specified path.
        /// </summary>
        /// <param name="path">Should match the path the package was loaded from; else nothing will get unloaded</param>
        public virtual void UnloadPackage(string path)
        {
            this.packageManagerLock.EnterWriteLock();

            try
            {
                // The match is an exact string comparison with the path the package was loaded
                // from. A different spelling of the same file finds nothing.
                var package = this.Packages.Versions.SelectMany(x => this.Packages[x]).FirstOrDefault(x => x.Reader.Path == path);

                if (package == null)
                {
                    return;
                }

                // Removing the signature allows the same package to be loaded again later.
                loadedPackagesBySignature.Remove(package.Reader.Signature);

                foreach (var feature in package.Features)
                {
                    this.Features.Remove(package.Version, feature);
                }

                this.Packages.Remove(package.Version, package);
            }
            finally
            {
                this.packageManagerLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// Loads all packages from a directory.
        /// </summary>
        /// <param name="path">The path of the directory to load.</param>
        public virtual void LoadPackagesFromDirectory(string path)
        {
            if (Directory.Exists(path))
            {
                var info = new DirectoryInfo(path);                
                this.LoadPackagesFromDirectory(info, this.Certificates);
            }
        }

        private void LoadPackagesFromDirectory(DirectoryInfo info, List<RsaCertificate> certificates)
        {
            // A file that fails to load is skipped. Files in a folder are loaded before its
            // subfolders, which are walked recursively to any depth.
            foreach (var file in info.EnumerateFiles())
            {
                try
                {
                    this.LoadPackage(file.FullName);
                }
                catch
                {
                    // Do nothing, skip the package, continue...
                }
            }

            foreach (var directory in info.EnumerateDirectories())
            {
                this.LoadPackagesFromDirectory(directory, certificates);
            }
        }

        /// <summary>
        /// Loads all certificates from a directory.
        /// </summary>
        /// <param name="path">The path of the directory to load.</param>
        public virtual void LoadCertificatesFromDirectory(string path)
        {
            if (Directory.Exists(path))
            {
                var info = new DirectoryInfo(path);
                this.LoadCertificatesFromDirectory(info);
            }
        }

        private void LoadCertificatesFromDirectory(DirectoryInfo info)
        {
            foreach (var file in info.EnumerateFiles())
            {
                try
                {
                    this.LoadCertificate(file.FullName);
                }
                catch
                {
                    // Do nothing, skip the certificate, continue...
                }
            }

            foreach (var directory in info.EnumerateDirectories())
            {
                this.LoadCertificatesFromDirectory(directory);
            }
        }

        /// <summary>
        /// Gets the last feature that matches provided name and package identifier.
        /// </summary>
        /// <param name="packageVersion">The package version to include in search.</param>
        /// <param name="featureName">The feature name to include in search.</param>
        /// <param name="packageIdentifier">The package identifier to include in search.</param>
        /// <returns>The latest feature matching provided name and package identifier or null if nothing matches.</returns>
        public Feature GetLatestFeatureByIdentifier(string packageVersion, string featureName, UniqueIdentifier packageIdentifier)
        {
            // The search covers only features registered under this package version. Among those
            // that match, the one with the newest Timestamp wins, and null is returned when
            // nothing matches.
            return this.Features[packageVersion].Where(f => f.Name == featureName && packageIdentifier.Includes(f.PackageIdentifier, false)).OrderByDescending(f => f.Timestamp).FirstOrDefault();
        }

        /// <summary>
        /// Gets the last feature that matches provided name and package identifier.
        /// </summary>
        /// <param name="packageVersion">The package version to include in search.</param>
        /// <param name="featureName">The feature name to include in search.</param>
        /// <param name="packageIdentifier">The package identifier to include in search.</param>
        /// <param name="featureIdentifier">The feature identifier to include in search.</param>
        /// <returns>The latest feature matching provided name and package identifier or null if nothing matches.</returns>
        public Feature GetLatestFeatureByIdentifier(string packageVersion, string featureName, UniqueIdentifier packageIdentifier, UniqueIdentifier featureIdentifier)
        {
            return this.Features[packageVersion].Where(f => f.Name == featureName && packageIdentifier.Includes(f.PackageIdentifier, false) && featureIdentifier.Includes(f.FeatureIdentifier, false)).OrderByDescending(f => f.Timestamp).FirstOrDefault();
        }

        /// <summary>
        /// Gets the last features grouped by there unique identifier.
        /// </summary>
        /// <param name="packageVersion">The package version to include in search.</param>
        /// <param name="featureName">The feature name to include in search.</param>
        /// <param name="packageIdentifier">The package identifier to include in search.</param>
        /// <returns>The latest features matching provided name and package identifier, one per package identifier.</returns>
        public IEnumerable<Feature> GetLatestUniqueFeaturesByIdentifier(string packageVersion, string featureName, UniqueIdentifier packageIdentifier)
        {
            // The results are grouped per package identifier, so each package contributes only its
            // newest matching feature. Evaluation is deferred, so the query runs when it is
            // enumerated.
            return this.Features[packageVersion].Where(f => f.Name == featureName && packageIdentifier.Includes(f.PackageIdentifier, false))
                .GroupBy(f => f.Package.Identifier, new UniqueIdentifierEqualityComparer())
                .Select(g => g.OrderByDescending(f => f.Timestamp).First());
        }

        /// <summary>
        /// Gets the last features grouped by there unique identifier.
        /// </summary>
        /// <param name="packageVersion">The package version to include in search.</param>
        /// <param name="featureName">The feature name to include in search.</param>
        /// <param name="packageIdentifier">The package identifier to include in search.</param>
        /// <param name="featureIdentifier">The feature identifier to include in search.</param>
        /// <returns>The latest features matching provided name and identifiers, one per package and feature identifier pair.</returns>
        public IEnumerable<Feature> GetLatestUniqueFeaturesByIdentifier(string packageVersion, string featureName, UniqueIdentifier packageIdentifier, UniqueIdentifier featureIdentifier)
        {
            // The results are grouped per pair of package identifier and feature identifier,
            // keeping the newest feature of each pair.
            return this.Features[packageVersion].Where(f => f.Name == featureName && packageIdentifier.Includes(f.PackageIdentifier, false) && featureIdentifier.Includes(f.FeatureIdentifier, false))
                .GroupBy(f => new UniqueIdentifierPair(f.Package.Identifier, f.FeatureIdentifier), new UniqueIdentifierPairEqualityComparer())
                .Select(g => g.OrderByDescending(f => f.Timestamp).First());
        }

        /// <summary>
        /// Loads all the packages and certificates from their default locations as specified by <see cref="PackageManager.DefaultCertificatesLocation"/> and <see cref="PackageManager.DefaultPackagesLocation"/>.
        /// </summary>
        public void LoadPackagesAndCertificatesFromDefaultLocation()
        {
            // Certificates are loaded first because packages are built with this manager as their
            // certificate source.
            this.LoadCertificatesFromDirectory(PackageManager.DefaultCertificatesLocation);
            this.LoadPackagesFromDirectory(PackageManager.DefaultPackagesLocation);
        }

        /// <summary>
        /// Reloads all the packages and certificates from their default locations as specified by <see cref="PackageManager.DefaultCertificatesLocation"/> and <see cref="PackageManager.DefaultPackagesLocation"/>.
        /// </summary>
        /// <remarks>
        /// Any previously loaded packages/certificates will be unloaded and then all available packages/certificates will be loaded. This can be useful if the user 
        /// adds new packages, removes old ones, or updates available certificates.
        /// </remarks>
        public void ReloadPackagesAndCertificatesFromDefaultLocation()
        {
            // All four sets are cleared under one write lock, so no reader sees packages without
            // their features or signatures. Loading happens after the lock is released, so readers
            // can briefly see an empty manager.
            this.packageManagerLock.EnterWriteLock();

            try
            {
                this.Packages.Clear();
                this.Features.Clear();
                this.Certificates.Clear();
                this.loadedPackagesBySignature.Clear();
            }
            finally
            {
                this.packageManagerLock.ExitWriteLock();
            }

            this.LoadPackagesAndCertificatesFromDefaultLocation();
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="PackageManager"/> class.
        /// </summary>
        ~PackageManager()
        {
            // The finalizer disposes the shared lock, so the lock must not be used once the
            // manager is unreachable.
            this.packageManagerLock.Dispose();
        }
    }
}
