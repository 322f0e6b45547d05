using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Packaging.Licensing;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace SolreTra.Tools.Packaging
{
    /// <summary>
    /// Provides access to elements related to a specific feature contained in a package.
    /// </summary>
    public class Feature : IEquatable<Feature>
    {
        /// <summary>
        /// Contents of the directory assigned to the feature.
        /// </summary>
        public DirectoryEntry<ReadableFileEntry> Contents { get; private set; }

        /// <summary>
        /// The outer package which contains the current feature.
        /// </summary>
        public Package Package { get; private set; }

        /// <summary>
        /// The unique identifier assigned to the <see cref="Package"/>.
        /// </summary>
        public UniqueIdentifier PackageIdentifier
        {
            get
            {
                return Package.Identifier;
            }
        }

        private UniqueIdentifier featureIdentifier;

        /// <summary>
        /// The unique identifier assigned to the current <see cref="Feature"/>.
        /// </summary>
        public UniqueIdentifier FeatureIdentifier
        {
            get
            {
                if (featureIdentifier != null)
                    return featureIdentifier;

                if (Contents[".identifier"] != null && Contents[".identifier"].IsFile)
                {
                    var file = Contents[".identifier"] as ReadableFileEntry;
                    using (var stream = file.OpenFile())
                    {
                        featureIdentifier = UniqueIdentifier.Parse(stream);
                    }
                }
                else
                {
                    featureIdentifier = new UniqueIdentifier();
                }

                return featureIdentifier;
            }
        }

        /// <summary>
        /// The timestamp of the current feature's <see cref="Package"/>.
        /// </summary>
        public Int64 Timestamp
        {
            get
            {
                return Package.Timestamp;
            }
        }

        private String name;
        /// <summary>
        /// The name of the current feature.
        /// </summary>
        public String Name
        {
            get
            {
                if (name != null)
                    return name;

                if (Contents[".feature"] != null && Contents[".feature"].IsFile)
                {
                    var stream = (Contents[".feature"] as ReadableFileEntry).OpenFile();
                    using (var reader = new StreamReader(stream))
                    {
                        name = reader.ReadToEnd();
                    }
                }                 
                else
                {
                    name = Contents.Name;
                }

                return name;
            }
        }

        /// <summary>
        /// The version identifier of the current feature's <see cref="Package"/>.
        /// </summary>
        public string Version
        {
            get
            {
                return Package.Version;
            }
        }

        private LicenseCapabilitySet capabilities;
        /// <summary>
        /// The capabilities assigned to the current feature.
        /// </summary>
        public LicenseCapabilitySet Capabilities
        {
            get
            {
                if (capabilities != null)
                    return capabilities;

                if (Contents[".license"] != null && Contents[".license"].IsFile)
                {
                    var stream = (Contents[".license"] as ReadableFileEntry).OpenFile();
                    using (var reader = new StreamReader(stream, Encoding.UTF8))
                    {
                        capabilities = LicenseCapabilitySet.Parse(reader.ReadToEnd());
                    }
                }
                else
                {
                    capabilities = new LicenseCapabilitySet(Enumerable.Empty<LicenseCapability>());
                }

                return capabilities;
            }
        }

        /// <summary>
        /// Creates a new <see cref="Feature"/> from the specified <see cref="Package"/> and <see cref="DirectoryEntry{ReadableFileEntry}"/>.
        /// </summary>
        /// <param name="parent">The package which contains the feature.</param>
        /// <param name="directory">The directory containing the feature's files.</param>
        public Feature(Package parent, DirectoryEntry<ReadableFileEntry> directory)
        {
            this.Contents = directory;
            this.Package = parent;
        }

        /// <summary>
        /// Provides a string representation of the current <see cref="Feature"/>.
        /// </summary>
        /// <returns>A string containing the timestamp of the feature and its name.</returns>
        public override string ToString()
        {
            return String.Format("{0} ({1})", Name, Timestamp);
        }

        /// <summary>
        /// Compares only the <see cref="FeatureIdentifier"/>, <see cref="Name"/>, <see cref="Timestamp"/>, and verison numbers of the specified features and returns a value indicating whether they are the same.
        /// </summary>
        /// <param name="obj">The object being compared to the current feature.</param>
        /// <returns><c>true</c> if the objects are the same, otherwise <c>false</c>.</returns>
        public override bool Equals(object obj)
        {
            return Equals(obj as Feature);
        }

        /// <summary>
        /// Compares only the <see cref="FeatureIdentifier"/>, <see cref="Name"/>, <see cref="Timestamp"/>, and verison numbers of the specified features and returns a value indicating whether they are the same.
        /// </summary>
        /// <param name="other">The other feature being compared.</param>
        /// <returns><c>true</c> if the features are the same, otherwise <c>false</c>.</returns>
        public bool Equals(Feature other)
        {
            return other != null &&
                   EqualityComparer<UniqueIdentifier>.Default.Equals(FeatureIdentifier, other.FeatureIdentifier) &&
                   Timestamp == other.Timestamp &&
                   Name == other.Name &&
                   Package.Version == other.Package.Version &&
                   EqualityComparer<UniqueIdentifier>.Default.Equals(PackageIdentifier, other.PackageIdentifier);
        }

        /// <summary>
        /// Calculates a hash code using only the <see cref="FeatureIdentifier"/>, <see cref="Name"/>, <see cref="Timestamp"/>, and version numbers of the current <see cref="Feature"/>.
        /// </summary>
        /// <returns>An integer representing a hash code for the current <see cref="Feature"/>.</returns>
        public override int GetHashCode()
        {
            var hashCode = 929776048;
            hashCode = hashCode * -1521134295 + EqualityComparer<UniqueIdentifier>.Default.GetHashCode(FeatureIdentifier);
            hashCode = hashCode * -1521134295 + Timestamp.GetHashCode();
            hashCode = hashCode * -1521134295 + Name.GetHashCode();
            hashCode = hashCode * -1521134295 + Package.Version.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<UniqueIdentifier>.Default.GetHashCode(PackageIdentifier);
            return hashCode;
        }
    }
}
