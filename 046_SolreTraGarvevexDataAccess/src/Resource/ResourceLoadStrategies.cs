/*
 * Defines how named resources are listed, tested, opened and sized, from three kinds of source.
 * One source is the files of a folder, another is the entries of a zip package, and the third is a
 * map that forwards each name to another source, possibly under a different name. A delegating
 * source can point at folder or zip sources, so one set of names may span several places without
 * callers telling them apart. The file also holds the package metadata that is read from XML
 * attributes, and the check a package passes before it is cached.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.DataAccess.Resource
{
    /// <summary>Where the named resources (files) of a package or folder are read from.</summary>
    public interface IResourceLoadStrategy
    {
        /// <summary>
        /// The names returned here are the ones that HasResource, GetStream and GetResourceSize
        /// accept.
        /// </summary>
        IEnumerable<string> GetAllResources();

        bool HasResource(string name);

        Stream GetStream(string name);

        long GetResourceSize(string name);
    }

    /// <summary>Resources are the files of one folder.</summary>
    public class DirectoryResourceLoadStrategy : IResourceLoadStrategy
    {
        private readonly string directory;

        public DirectoryResourceLoadStrategy(string directory)
        {
            this.directory = directory;
        }

        public IEnumerable<string> GetAllResources()
        {
            // Returns bare top-level file names, without the folder, so they can be passed back to
            // the other methods. A missing folder gives an empty list rather than an exception.
            return Directory.Exists(directory) ? Directory.GetFiles(directory).Select(Path.GetFileName).ToList() : new List<string>();
        }

        public bool HasResource(string name)
        {
            return File.Exists(Path.Combine(directory, name));
        }

        public Stream GetStream(string name)
        {
            // The caller owns the returned file stream and must dispose of it.
            return File.OpenRead(Path.Combine(directory, name));
        }

        public long GetResourceSize(string name)
        {
            return new FileInfo(Path.Combine(directory, name)).Length;
        }
    }

    /// <summary>Resources are the entries of a zip package, opened anew for each read.</summary>
    public class ZipResourceLoadStrategy : IResourceLoadStrategy
    {
        /// <summary>
        /// Called once per operation. Each method wraps the stream it returns in a new ZipArchive
        /// and disposes of the archive, which also closes that stream, so the function must hand
        /// out a fresh stream on every call.
        /// </summary>
        private readonly Func<Stream> packageStream;

        public ZipResourceLoadStrategy(Func<Stream> packageStream)
        {
            this.packageStream = packageStream;
        }

        public IEnumerable<string> GetAllResources()
        {
            return GetResources();
        }

        /// <summary>The entries whose names start with the prefix.</summary>
        public IList<string> GetResources(string prefix)
        {
            // A null prefix matches every entry, and the match ignores case, so "Data/" also finds
            // "data/a.xml".
            return GetResources().Where(name => name.StartsWith(prefix ?? string.Empty, StringComparison.OrdinalIgnoreCase)).ToList();
        }

        public IList<string> GetResources()
        {
            // Full names keep their folder parts, for example "sub/file.xml", whereas the folder
            // strategy returns bare file names.
            using (var zip = new ZipArchive(packageStream(), ZipArchiveMode.Read))
                return zip.Entries.Select(e => e.FullName).ToList();
        }

        public bool HasResource(string name)
        {
            using (var zip = new ZipArchive(packageStream(), ZipArchiveMode.Read))
                return zip.GetEntry(name) != null;
        }

        public Stream GetStream(string name)
        {
            using (var zip = new ZipArchive(packageStream(), ZipArchiveMode.Read))
            {
                var entry = zip.GetEntry(name);
                if (entry == null)
                    throw new FileNotFoundException("No entry " + name + " in the package.", name);
                // The entry is copied into memory because the archive, and with it the entry
                // stream, is disposed of when this method returns. The copy is rewound so the
                // caller reads it from the start.
                var copy = new MemoryStream();
                using (var s = entry.Open())
                    s.CopyTo(copy);
                copy.Position = 0;
                return copy;
            }
        }

        public long GetResourceSize(string name)
        {
            using (var zip = new ZipArchive(packageStream(), ZipArchiveMode.Read))
                return zip.GetEntry(name).Length;
        }
    }

    /// <summary>Resources gathered from other strategies: name to (strategy, name there).</summary>
    public class DelegatingResourceStrategy : IResourceLoadStrategy
    {
        private readonly IDictionary<string, Tuple<IResourceLoadStrategy, string>> pairs;

        public DelegatingResourceStrategy(IDictionary<string, Tuple<IResourceLoadStrategy, string>> pairs)
        {
            this.pairs = pairs;
        }

        public IEnumerable<string> GetAllResources()
        {
            // Copies the keys into a list, so the result does not change when the map changes
            // later.
            return pairs.Keys.ToList();
        }

        public bool HasResource(string name)
        {
            return pairs.ContainsKey(name);
        }

        public Stream GetStream(string name)
        {
            // An unknown name throws KeyNotFoundException from the indexer, whereas the zip
            // strategy throws FileNotFoundException.
            var pair = pairs[name];
            // Item2 is the name the target strategy uses, so a resource can be exposed here under
            // a different name than it has there.
            return pair.Item1.GetStream(pair.Item2);
        }

        public long GetResourceSize(string name)
        {
            var pair = pairs[name];
            return pair.Item1.GetResourceSize(pair.Item2);
        }
    }

    /// <summary>The kinds of device package.</summary>
    public enum PackageType
    {
        ReleaseMode,
        Radio,
        Device,
    }

    /// <summary>The metadata of a device package (its meta.xml; the hash is an attribute).</summary>
    [Serializable]
    [XmlRoot("PackageInfo")]
    public class PackageInfo
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public PackageType PackageType { get; set; }

        [XmlAttribute("BuildNumber")]
        public string BuildNumberString { get; set; }

        /// <summary>
        /// Recomputed on every read from the serialized string. XmlIgnore keeps it out of the XML,
        /// and an absent or unparsable attribute gives ExtendedVersion.Zero instead of an
        /// exception.
        /// </summary>
        [XmlIgnore]
        public ExtendedVersion BuildNumber
        {
            get
            {
                ExtendedVersion version;
                return ExtendedVersion.TryParse(BuildNumberString, out version) ? version : ExtendedVersion.Zero;
            }
        }

        [XmlAttribute]
        public DateTime BuildDateTime { get; set; }

        [XmlAttribute]
        public string Sha256Hash { get; set; }
    }

    /// <summary>Checks a package before it is taken into the cache.</summary>
    public interface IPackageValidator
    {
        bool Validate(IResourceLoadStrategy loadStrategy, PackageInfo packageInfo);
    }
}
