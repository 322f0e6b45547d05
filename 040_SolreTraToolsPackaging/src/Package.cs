using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Packaging.Licensing;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace SolreTra.Tools.Packaging
{
    /// <summary>
    /// Represents a package file (*.HPF) created using Tridium Niagara Runtime Edition 4.6 or higher along with the packaging tools (HPFPACK).
    /// </summary>
    public class Package : IEquatable<Package>
    {
        /// <summary>
        /// The unique identifier assigned to the current <see cref="Package"/>.
        /// </summary>
        public UniqueIdentifier Identifier { get; private set; }

        /// <summary>
        /// The timestamp assigned when the current <see cref="Package"/> was created.
        /// </summary>
        public Int64 Timestamp { get; private set; }

        /// <summary>
        /// The version identifier of the current <see cref="Package"/>.
        /// </summary>
        public String Version { get; private set; }

        /// <summary>
        /// The capabilities assigned to the current <see cref="Package"/>
        /// </summary>
        public LicenseCapabilitySet Capabilities { get; private set; }

        /// <summary>
        /// The <see cref="BundleReader"/> instance associated with the current <see cref="Package"/>.
        /// </summary>
        public BundleReader Reader { get; private set; }
        
        private readonly List<Feature> features = new List<Feature>();
        /// <summary>
        /// Provides access to the collection of <see cref="Feature"/> objects contained in the current <see cref="Package"/>.
        /// </summary>
        public IReadOnlyCollection<Feature> Features
        {
            get
            {
                return features.AsReadOnly();
            }
        }

        private ICertificateSource CertificateSource { get; set; }
        /// <summary>
        /// Controls if digital signature and hash signature values are verified when files are read from the current <see cref="Package"/>.
        /// </summary>
        private SecurityEnablementSource SecurityEnablement { get; set; } = new SecurityEnablementSource();

        /// <summary>
        /// Creates a new <see cref="Package"/> from a file path.
        /// </summary>
        /// <param name="path">The absolute path to the *.hpf file.</param>
        /// <param name="certificateSource">A pre-existing <see cref="ICertificateSource"/> instance if desired.</param>
        public Package(string path, ICertificateSource certificateSource)
        {
            this.CertificateSource = certificateSource;
            this.Reader = new BundleReader(path, certificateSource, SecurityEnablement, false, false);

            this.Load();
        }

        /// <summary>
        /// Creates a new <see cref="Package"/> from the specified streaming callback.
        /// </summary>
        /// <param name="streamCallback">The streaming calback which returns a <see cref="Stream"/> containing the package's data.</param>
        /// <param name="certificateSource">A pre-existing <see cref="ICertificateSource"/> instance if desired.</param>
        public Package(Func<Stream> streamCallback, ICertificateSource certificateSource)
        {
            this.CertificateSource = certificateSource;
            this.Reader = new BundleReader(streamCallback, CertificateSource, SecurityEnablement, false, false);

            this.Load();
        }

        private void Load()
        {
            using (SecurityEnablement.Disable())
            {
                // Load package identifier...
                var identifierEntry = Reader.TableOfContents.Root[".identifier"];
                if (identifierEntry is null)
                    throw new Exception("Invalid package format.  The /.identifier file is missing.");

                if (identifierEntry.IsFile)
                {
                    using (var stream = (identifierEntry as ReadableFileEntry).OpenFile())
                    {
                        this.Identifier = Packaging.UniqueIdentifier.Parse(stream);
                    }
                }
                else
                {
                    throw new InvalidDataException("/.identifier must be a file.");
                }

                // Load timestamp...
                var timestampEntry = Reader.TableOfContents.Root[".timestamp"];
                if (timestampEntry is null)
                    throw new Exception("Invalid package format.  The /.timestamp file is missing.");

                if (timestampEntry.IsFile)
                {
                    using (var stream = (timestampEntry as ReadableFileEntry).OpenFile())
                    {
                        using (var reader = new StreamReader(stream, Encoding.UTF8))
                        {
                            this.Timestamp = long.Parse(reader.ReadLine().Trim(), CultureInfo.InvariantCulture);
                        }
                    }
                }
                else
                {
                    throw new InvalidDataException("/.timestamp must be a file.");
                }

                // Load version...
                var versionEntry = Reader.TableOfContents.Root[".version"];
                if (versionEntry is null)
                    throw new Exception("Invalid package format.  The /.version file is missing.");

                if (versionEntry.IsFile)
                {
                    using (var stream = (versionEntry as ReadableFileEntry).OpenFile())
                    {
                        using (var reader = new StreamReader(stream, Encoding.UTF8))
                        {
                            this.Version = reader.ReadLine().Trim();
                        }
                    }
                }
                else
                {
                    throw new InvalidDataException("/.version must be a file.");
                }

                // Load features...
                foreach (var directory in Reader.TableOfContents.Root.Subdirectories)
                {
                    features.Add(new Feature(this, directory));
                }

                // Load capabilities...
                var capabilitiesEntry = Reader.TableOfContents.Root[".license"];
                if (capabilitiesEntry != null && capabilitiesEntry.IsFile)
                {
                    using (var stream = (capabilitiesEntry as ReadableFileEntry).OpenFile())
                    {
                        using (var reader = new StreamReader(stream, Encoding.UTF8))
                        {
                            var content = reader.ReadToEnd();

                            Capabilities = LicenseCapabilitySet.Parse(content);
                        }
                    }
                }
                else
                {
                    Capabilities = new LicenseCapabilitySet(Enumerable.Empty<LicenseCapability>());
                }
            }
        }

        /// <summary>
        /// Compares the <see cref="Identifier"/>, <see cref="Timestamp"/>, and <see cref="Version"/> values of the current and specified packages to determine if they are the same.
        /// </summary>
        /// <param name="obj">The object being compared.</param>
        /// <returns><c>true</c> if the identifiers, versions, and timestamps are the same, otherwise <c>false</c>.</returns>
        public override bool Equals(object obj)
        {
            return Equals(obj as Package);
        }

        /// <summary>
        /// Compares the <see cref="Identifier"/>, <see cref="Timestamp"/>, and <see cref="Version"/> values of the current and specified packages to determine if they are the same.
        /// </summary>
        /// <param name="other">The other package being compared.</param>
        /// <returns><c>true</c> if the identifiers, versions, and timestamps are the same, otherwise <c>false</c>.</returns>
        public bool Equals(Package other)
        {
            return other != null &&
                   EqualityComparer<UniqueIdentifier>.Default.Equals(Identifier, other.Identifier) &&
                   Timestamp == other.Timestamp &&
                   Version == other.Version;
        }

        /// <summary>
        /// Calculates a hash code using only the <see cref="Identifier"/>, <see cref="Timestamp"/>, and <see cref="Version"/> values of the current <see cref="Package"/>.
        /// </summary>
        /// <returns>An integer representing a hash code for the current <see cref="Package"/>.</returns>
        public override int GetHashCode()
        {
            var hashCode = 929776048;
            hashCode = hashCode * -1521134295 + EqualityComparer<UniqueIdentifier>.Default.GetHashCode(Identifier);
            hashCode = hashCode * -1521134295 + Timestamp.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<String>.Default.GetHashCode(Version);
            return hashCode;
        }

        /// <summary>
        /// Compares the <see cref="Identifier"/>, <see cref="Timestamp"/>, and <see cref="Version"/> values of the specified <see cref="Package"/> objects to determine if they are the same.
        /// </summary>
        /// <param name="package1">The first <see cref="Package"/> being compared.</param>
        /// <param name="package2">The second <see cref="Package"/> being compared including the second package in the comparison.</param>
        /// <returns><c>true</c> if the identifiers, timestamps, and versions are the same, otherwise <c>false</c>.</returns>
        public static bool operator ==(Package package1, Package package2)
        {
            return EqualityComparer<Package>.Default.Equals(package1, package2);
        }

        /// <summary>
        /// Compares the <see cref="Identifier"/>, <see cref="Timestamp"/>, and <see cref="Version"/> values of the specified <see cref="Package"/> objects to determine if they are the same.
        /// </summary>
        /// <param name="package1">The first <see cref="Package"/> being compared.</param>
        /// <param name="package2">The second <see cref="Package"/> being compared including the second package in the comparison.</param>
        /// <returns><c>false</c> if the packages are the same, <c>true</c> if they are not the same.</returns>
        public static bool operator !=(Package package1, Package package2)
        {
            return !(package1 == package2);
        }

        /// <summary>
        /// Provides a string representation of the current <see cref="Package"/>.
        /// </summary>
        /// <returns>A string containing the timestamp and unique identifier of the package.</returns>
        public override string ToString()
        {
            return string.Format("{0} - {1}", Timestamp, Identifier.ToString());
        }
    }
}
