using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Packaging.Bundles.Bundle;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.IO.Abstractions;
using System.Linq;
using System.Runtime.Caching;
using System.Security.Cryptography.X509Certificates;

namespace SolreTra.Tools.Packaging
{
    /// <summary>
    /// A PackageManager that will automatically reload packages when the bundle file has been updated.
    /// </summary>
    public class PackageManagerWithWatcher : PackageManager, IDisposable
    {
        // A cache invalidation should not happen instantaneously
        // after receiving a file watcher event. Wait ten seconds.
        // We may receive multiple events for the same file in this time.
        private readonly CacheItemPolicy defaultFileWatcherCacheItemPolicy;
        /// <summary>
        /// A one-minute sliding window used only for watcher errors, so a full directory rescan is
        /// not repeated while errors keep arriving.
        /// </summary>
        private readonly CacheItemPolicy oneMinuteFileWatcherCacheItemPolicy;

        private readonly MemoryCache fileWatcherMemoryCache;
        private readonly IFileSystemWatcherFactory fileSystemWatcherFactory;
        private readonly IDictionary<string, IFileSystemWatcher> packageWatchers = new ConcurrentDictionary<string, IFileSystemWatcher>();

        /// <summary>
        /// Constructs a new PackageManagerWithWatcher object to manage and load packages and certificates.
        /// </summary>
        public PackageManagerWithWatcher()
            : this(new FileSystemWatcherFactory(), new MemoryCache("PackageManagerWithWatcherCache"))
        { }

        /// <summary>
        /// Both dependencies are injected so the watcher factory and the debounce cache can be
        /// replaced; this instance owns the cache and disposes it in Dispose.
        /// </summary>
        internal PackageManagerWithWatcher(IFileSystemWatcherFactory fileSystemWatcherFactory, MemoryCache fileWatcherMemoryCache)
        {
            this.fileSystemWatcherFactory = fileSystemWatcherFactory;
            this.fileWatcherMemoryCache = fileWatcherMemoryCache;

            // Both policies route expiry to the same handler; a sliding expiration means every new
            // event for the same path pushes the callback back by the full window.
            defaultFileWatcherCacheItemPolicy = new CacheItemPolicy()
            {
                RemovedCallback = OnFileWatcherCallbackCacheItemRemoved,
                SlidingExpiration = TimeSpan.FromSeconds(10)
            };
            oneMinuteFileWatcherCacheItemPolicy = new CacheItemPolicy()
            {
                RemovedCallback = OnFileWatcherCallbackCacheItemRemoved,
                SlidingExpiration = TimeSpan.FromMinutes(1)
            };
        }

        /// <summary>
        /// Loads a certificate from the specified file.
        /// </summary>
        /// <param name="path">The path to the certificate to be loaded.</param>
        /// <returns>The loaded certificate object.</returns>
        public override SolreTra.Tools.Packaging.Bundles.ICertificate LoadCertificate(string path)
        {
            var fullPath = Path.GetFullPath(path);

            // The file is loaded before the watcher is added, so a load that throws leaves no
            // watcher behind.
            var result = base.LoadCertificate(fullPath);

            // Reload and unload go through the non-watching load and the path-based unload, so a
            // change event never adds a second watcher for the same file.
            WatchFileForUpdates(
                fullPath,
                (certPath) => LoadCertificateWithoutWatching(certPath),
                (certPath) => UnloadCertificateByPath(certPath)
                );

            return result;
        }

        /// <summary>
        /// Loads a certificate file but does not watch for updates to that file.
        /// </summary>
        /// <param name="path">The path to the certificate to be loaded.</param>
        /// <returns>The loaded certificate object.</returns>
        public SolreTra.Tools.Packaging.Bundles.ICertificate LoadCertificateWithoutWatching(string path)
        {
            var fullPath = Path.GetFullPath(path);
            return base.LoadCertificate(fullPath);
        }

        /// <summary>
        /// Loads all certificates in the specified directory and watches the directory for new certificates.
        /// </summary>
        /// <param name="path">The path to the directory containing the certificates to be loaded.</param>
        public override void LoadCertificatesFromDirectory(string path)
        {
            var fullPath = Path.GetFullPath(path);
            // A missing directory is skipped silently, with nothing loaded and no watcher added.
            if (Directory.Exists(fullPath))
            {
                LoadCertificatesFromDirectory(new DirectoryInfo(fullPath));
                WatchDirectoryForCertificateUpdates(fullPath);
            }
        }

        private void LoadCertificatesFromDirectory(DirectoryInfo info)
        {
            // Files at this level are loaded first and subfolders afterwards, recursively, so the
            // whole tree is covered.
            var files = info.EnumerateFiles();
            foreach (var file in files)
            {
                try
                {
                    base.LoadCertificate(file.FullName);
                }
                catch
                {
                    // couldn't load the certificate, don't fail just because we couldn't load
                    // this single file
                }
            }

            var directories = info.EnumerateDirectories();
            foreach (var directory in directories)
            {
                LoadCertificatesFromDirectory(directory);
            }
        }

        /// <summary>
        /// Unloads the certificate matching the given path, or unloads all certificates in that path if a directory is specified.
        /// </summary>
        /// <param name="path">The path to the file or directory whose certificates should be unloaded.</param>
        /// <returns>Whether or not the certificates were found and unloaded.</returns>
        public override bool UnloadCertificateByPath(string path)
        {
            var fullPath = Path.GetFullPath(path);
            // The watcher is removed only when something was unloaded, so an unknown path leaves
            // any existing watcher in place.
            var result = base.UnloadCertificateByPath(fullPath);

            if (result)
            {
                StopWatchingFileForUpdates(fullPath);
            }

            return result;
        }

        /// <summary>
        /// Unloads the certificate matching the given identifier.
        /// </summary>
        /// <param name="identifier">The identifier of the certificate to unload.</param>
        /// <returns>Whether or not the certificates were found and unloaded.</returns>
        public override bool UnloadCertificateByIdentifier(string identifier)
        {
            // The path is looked up before the unload because the lookup entry may no longer be
            // there afterwards; an unknown identifier throws here before anything is unloaded.
            var fullPath = this.pathToCertificateLookup.Reverse[identifier];
            var result = base.UnloadCertificateByIdentifier(identifier);

            if (result)
            {
                StopWatchingFileForUpdates(fullPath);
            }

            return result;
        }

        /// <summary>
        /// Loads a package from the specified .bundle file
        /// </summary>
        /// <param name="path">The path to a .bundle file to load.</param>
        /// <returns>A boolean representing whether or not the package was successfully loaded.</returns>
        public override bool LoadPackage(string path)
        {
            var fullPath = Path.GetFullPath(path);
            var result = base.LoadPackage(fullPath);

            // A file that failed to load gets no watcher, so later edits to it are not picked up
            // unless its directory is watched.
            if (result)
            {
                WatchFileForUpdates(
                    fullPath,
                    LoadPackageWithoutWatching,
                    UnloadPackage
                    );
            }

            return result;
        }

        /// <summary>
        /// Loads a package from the specified .bundle file without watching it for updates.
        /// </summary>
        /// <param name="path">The path to a .bundle file to load.</param>
        public void LoadPackageWithoutWatching(string path)
        {
            var fullPath = Path.GetFullPath(path);
            base.LoadPackage(fullPath);
        }

        /// <summary>
        /// Loads all packages from a specified directory, and watches the directory for changes.
        /// </summary>
        /// <param name="path">The path to the directory to load bundles from.</param>
        public override void LoadPackagesFromDirectory(string path)
        {
            var fullPath = Path.GetFullPath(path);
            // Unlike certificates, no existence check is made here, so a missing directory throws
            // from the enumeration.
            LoadPackagesFromDirectory(new DirectoryInfo(fullPath));
            WatchDirectoryForPackageUpdates(fullPath);
        }

        private void LoadPackagesFromDirectory(DirectoryInfo info)
        {
            var files = info.EnumerateFiles();
            foreach (var file in files)
            {
                try
                {
                    base.LoadPackage(file.FullName);
                }
                catch
                {
                    // couldn't load the package, don't fail just because we couldn't load
                    // this single file
                }
            }

            var directories = info.EnumerateDirectories();
            foreach (var directory in directories)
            {
                LoadPackagesFromDirectory(directory);
            }
        }

        // For directory watchers, we want to be clever about loading packages
        // If the file exists already, don't reload it, and eliminate it from the new packages
        // Unload all previous packages in that directory (recursively), and then re-load all remaining packages
        private void ReloadPackagesInDirectory(string path, string extension)
        {
            var fullPath = Path.GetFullPath(path);

            // Include a separator character so that we don't consider
            // a folder named foobar to contain files in a folder named foo
            fullPath = fullPath + Path.DirectorySeparatorChar;

            // The search is recursive, to match the watcher's IncludeSubdirectories, so packages
            // in subfolders are kept as well.
            var packagePathsInDir = Directory.GetFiles(fullPath, $"*.{extension}", SearchOption.AllDirectories)
                .ToList();


            // An upgradeable read lock allows the base unload and load calls to take the write
            // lock while the package list is read.
            this.packageManagerLock.EnterUpgradeableReadLock();
            try
            {
                // Packages with no file path (not loaded from disk) are never touched by a rescan.
                var packagesInDir = from packages in Packages.Versions.SelectMany(x => Packages[x])
                                    where packages.Reader.Path != null
                                    where packages.Reader.Path.StartsWith(fullPath)
                                    select packages;

                foreach (var package in packagesInDir)
                {
                    // If this path no longer exists, remove the package
                    if (!packagePathsInDir.Contains(package.Reader.Path))
                    {
                        base.UnloadPackage(package.Reader.Path);
                    }
                    // if this path exists, don't reload it
                    else
                    {
                        packagePathsInDir.Remove(package.Reader.Path);
                    }
                }

                // Only files that were not already loaded remain in the list here, so existing
                // packages are not reloaded.
                foreach (var packagePath in packagePathsInDir)
                {
                    base.LoadPackage(packagePath);
                }

            }
            finally
            {
                this.packageManagerLock.ExitUpgradeableReadLock();
            }
        }

        /// <summary>
        /// Unloads all packages loaded from the package file at the specified path.
        /// </summary>
        /// <param name="path">The file path to the package to be unloaded.</param>
        public override void UnloadPackage(string path)
        {
            var fullPath = Path.GetFullPath(path);
            base.UnloadPackage(fullPath);
            this.StopWatchingFileForUpdates(fullPath);
        }

        /// <summary>
        /// Watches a directory for bundle file changes.
        /// </summary>
        /// <param name="path">The path to the directory containing the bundle files.</param>
        /// <returns>Whether or not the directory was successfully watched.</returns>
        public bool WatchDirectoryForPackageUpdates(string path)
        {
            return WatchDirectoryForFileUpdates(
                path,
                "bundle",
                LoadPackageWithoutWatching,
                UnloadPackage
                );
        }

        /// <summary>
        /// Stops watching a directory for changes to bundle files.
        /// </summary>
        /// <param name="path">The path to the directory containing the bundle files.</param>
        /// <returns>Whether or not the directory was successfully unwatched.</returns>
        public bool StopWatchingDirectoryForPackageUpdates(string path)
        {
            return this.StopWatchingDirectoryForFileUpdates(path, "bundle");
        }

        /// <summary>
        /// Watches a directory for certificate file changes.
        /// </summary>
        /// <param name="path">The path to the directory containing the certificate files.</param>
        /// <returns>Whether or not the directory was successfully watched.</returns>
        public bool WatchDirectoryForCertificateUpdates(string path)
        {
            return WatchDirectoryForFileUpdates(
                path,
                "cert",
                (certPath) => LoadCertificateWithoutWatching(certPath),
                (certPath) => UnloadCertificateByPath(certPath)
                );
        }

        /// <summary>
        /// Stops watching a directory for changes to certificate files.
        /// </summary>
        /// <param name="path">The path to the directory containing the certificate files.</param>
        /// <returns>Whether or not the directory was successfully unwatched.</returns>
        public bool StopWatchingDirectoryForCertificateUpdates(string path)
        {
            return this.StopWatchingDirectoryForFileUpdates(path, "cert");
        }

        private bool WatchDirectoryForFileUpdates(string path, string extension, Action<string> addCallback, Action<string> deleteCallback)
        {
            var fullPath = Path.GetFullPath(path);
            // The watcher key combines the directory and the extension pattern, so one folder can
            // have both a bundle watcher and a cert watcher; StopWatchingDirectoryForFileUpdates
            // must build the same key.
            var watchedPath = $"{fullPath}/*.{extension}";
            if (packageWatchers.ContainsKey(watchedPath))
            {
                return false;
            }

            // the fileWatcherFactory constructs an object that can't be directly instantiated
            var fileWatcher = fileSystemWatcherFactory.CreateNew();

            fileWatcher.Path = fullPath;
            fileWatcher.IncludeSubdirectories = true;
            fileWatcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.LastWrite;
            fileWatcher.Filter = $"*.{extension}";
            // This is a larger internal event buffer; if it overflows the Error event fires and a
            // full rescan is queued.
            fileWatcher.InternalBufferSize = 16384;

            fileWatcher.Created += (object sender, FileSystemEventArgs args) =>
            {
                CacheFileEvent(args.FullPath, addCallback);
            };
            fileWatcher.Changed += (object sender, FileSystemEventArgs args) =>
            {
                CacheFileEvent(args.FullPath, addCallback);
            };
            fileWatcher.Deleted += (object sender, FileSystemEventArgs args) =>
            {
                CacheFileEvent(args.FullPath, deleteCallback);
            };
            // On a watcher error individual events may have been lost, so the whole directory is
            // rescanned after the one-minute window.
            fileWatcher.Error += (object sender, System.IO.ErrorEventArgs args) =>
            {
                // The key here is the original path argument, not fullPath, so a debounced rescan
                // is keyed separately from file events.
                CacheFileEvent(
                    path,
                    (eventPath) =>
                    {
                        if (extension == "bundle")
                        {
                            ReloadPackagesInDirectory(eventPath, extension);
                        }
                        else
                        {
                            LoadCertificatesFromDirectory(new DirectoryInfo(Path.GetFullPath(eventPath)));
                        }
                    },
                    oneMinuteFileWatcherCacheItemPolicy
                    );
            };

            fileWatcher.EnableRaisingEvents = true;

            packageWatchers[watchedPath] = fileWatcher;

            return true;
        }

        private bool WatchFileForUpdates(string filePath, Action<string> addCallback, Action<string> deleteCallback)
        {
            var fullPath = Path.GetFullPath(filePath);
            // Returns false without changes if the file is already watched, so callers can call
            // this repeatedly.
            if (packageWatchers.ContainsKey(fullPath))
            {
                return false;
            }

            var fileWatcher = fileSystemWatcherFactory.CreateNew();

            fileWatcher.Path = Path.GetDirectoryName(fullPath);
            fileWatcher.IncludeSubdirectories = false;
            fileWatcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.LastWrite;
            // The filter is the exact file name in its own folder, so only that file raises
            // events.
            fileWatcher.Filter = Path.GetFileName(fullPath);

            fileWatcher.Created += (object sender, FileSystemEventArgs args) =>
            {
                CacheFileEvent(args.FullPath, addCallback);
            };
            fileWatcher.Changed += (object sender, FileSystemEventArgs args) =>
            {
                CacheFileEvent(args.FullPath, addCallback);
            };
            fileWatcher.Deleted += (object sender, FileSystemEventArgs args) =>
            {
                CacheFileEvent(args.FullPath, deleteCallback);
            };

            fileWatcher.EnableRaisingEvents = true;

            packageWatchers[fullPath] = fileWatcher;

            return true;
        }

        private void CacheFileEvent(string filePath, Action<string> callback, CacheItemPolicy fileWatcherCacheItemPolicy = null)
        {
            // If an entry already exists, the new item is dropped and the existing one is
            // returned; only its callback is replaced, so its path and retry count are kept. For
            // example, Created then Deleted within ten seconds runs just the delete callback once.
            var cacheItem = fileWatcherMemoryCache.AddOrGetExisting(filePath, new FileWatcherCacheItem() { FilePath = filePath, Callback = callback }, fileWatcherCacheItemPolicy ?? defaultFileWatcherCacheItemPolicy) as FileWatcherCacheItem;
            // An existing callback was found, and the filepath has been updated
            // Update the callback, but keep the filepath
            if (cacheItem != null)
            {
                cacheItem.Callback = callback;
            }
        }

        private bool StopWatchingDirectoryForFileUpdates(string path, string extension)
        {
            var fullPath = Path.GetFullPath(path);
            var watchedPath = $"{fullPath}/*.{extension}";
            IFileSystemWatcher watcher;
            if (!this.packageWatchers.TryGetValue(watchedPath, out watcher))
            {
                return false;
            }
            watcher.Dispose();
            this.packageWatchers.Remove(watchedPath);
            return true;
        }

        private bool StopWatchingFileForUpdates(string filePath)
        {
            var fullPath = Path.GetFullPath(filePath);
            if (!this.packageWatchers.ContainsKey(fullPath))
            {
                return false;
            }
            else
            {
                // The watcher is disposed before removal so it stops raising events for a path
                // that is no longer tracked.
                this.packageWatchers[fullPath].Dispose();
                this.packageWatchers.Remove(fullPath);
                return true;
            }
        }

        /// <summary>
        /// Disposes of the PackageManagerWithWatcher, disabling all watchers and halting callbacks.
        /// </summary>
        public void Dispose()
        {
            // The cache is disposed first, so pending debounced callbacks are dropped before the
            // watchers stop.
            this.fileWatcherMemoryCache.Dispose();
            foreach (var kvp in packageWatchers)
            {
                kvp.Value.Dispose();
            }
        }

        private void OnFileWatcherCallbackCacheItemRemoved(CacheEntryRemovedArguments args)
        {
            // Only expiry runs the callback; removal by replacement, by Set or by disposal does
            // not.
            if (args.RemovedReason == CacheEntryRemovedReason.Expired)
            {
                var cacheItem = args.CacheItem.Value as FileWatcherCacheItem;
                if (cacheItem != null)
                {
                    try
                    {
                        // Attempt to invoke the callback; this file has been in the cache
                        // long enough that we can hope nothing should block the file for usage anymore.
                        cacheItem.Callback(cacheItem.FilePath);
                    }
                    // Sometimes the package manager is being disposed for modification while a new file is inserted
                    // Just don't add it, it will be cancelled soon and re-added from scratch
                    catch (InvalidOperationException) { }
                    // We might be getting a callback because of an IOException, which happens if the
                    // file watcher event happens before the file handle is closed
                    // Attempt to solve this by re-caching the item; this will fail silently after a certain
                    // number of tries
                    catch (IOException)
                    {
                        // There are at most 20 retries, about 200 seconds at the ten-second
                        // window, after which the event is dropped.
                        if (cacheItem.CacheCount < 20)
                        {
                            cacheItem.CacheCount += 1;
                            // Set replaces the entry without Expired, so this re-queue does not
                            // run the callback at once.
                            fileWatcherMemoryCache.Set(cacheItem.FilePath, cacheItem, defaultFileWatcherCacheItemPolicy);
                        }
                    }
                }
            }
        }

        internal class FileWatcherCacheItem
        {
            public string FilePath { get; set; }
            public Action<string> Callback { get; set; }
            /// <summary>
            /// Counts IOException retries for this path; it is reset only when a fresh item is
            /// created.
            /// </summary>
            public int CacheCount { get; set; }
        }
    }
}
