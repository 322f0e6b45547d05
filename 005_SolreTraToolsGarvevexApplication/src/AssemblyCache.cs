/*
 * Loads assemblies from DLL files inside package features and keeps them in a process-wide
 * dictionary, so each DLL is loaded at most once per key. GetAssemblyFromFeature builds a key from
 * the feature's package identifier, feature identifier, timestamp and name plus the DLL name. On a
 * hit it returns the cached assembly; otherwise it calls LoadAssembly, which copies the DLL bytes
 * into memory and loads them with Assembly.Load. Open, read and load failures are each mapped to
 * an AssemblyLoadFailureException naming the package, feature and file.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    internal static class AssemblyCache
    {
        /// <summary>
        /// Guards Assemblies. The whole lookup-then-load runs under this lock, so two threads
        /// asking for the same key cannot both load it and then collide on Dictionary.Add, which
        /// throws on a duplicate key.
        /// </summary>
        private static object Lock { get; } = new object();
        private static Dictionary<AssemblyIdentifier, Assembly> Assemblies { get; } = new Dictionary<AssemblyIdentifier, Assembly>();

        public static Assembly GetAssemblyFromFeature(Feature feature, string dllName)
        {
            lock (Lock)
            {
                AssemblyIdentifier key = AssemblyIdentifier.FromFeatureAndDllName(feature, dllName);
                if (Assemblies.TryGetValue(key, out Assembly assembly))
                {
                    return assembly;
                }

                // If loading throws, Add is never reached, so a failed key is not cached and the
                // next call tries the load again.
                assembly = LoadAssembly(feature, dllName);
                Assemblies.Add(key, assembly);
                return assembly;
            }
        }

        /// <summary>
        /// The DLL entry is read fully into a byte array, and its stream is disposed before
        /// Assembly.Load runs, so the loaded assembly does not depend on the package stream. The
        /// content entry is cast to ReadableFileEntry, and a failure to open it gets its own
        /// message.
        /// </summary>
        private static Assembly LoadAssembly(Feature feature, string dllName)
        {
            byte[] dllbytes = Helpers.ThrowOnFailure<byte[]>(
                () =>
                {
                    using (Stream stream = Helpers.ThrowOnFailure(() => ((ReadableFileEntry)feature.Contents[dllName]).OpenFile(),
                        () => new AssemblyLoadFailureException(feature.PackageIdentifier, feature.FeatureIdentifier, feature.Name, dllName, "Unable to open the DLL for reading.")))
                    {
                        using (MemoryStream outStream = new MemoryStream())
                        {
                            stream.CopyTo(outStream);
                            return outStream.ToArray();
                        }
                    }

                },
                (inner) => new AssemblyLoadFailureException(feature.PackageIdentifier, feature.FeatureIdentifier, feature.Name, dllName, "Unable to read the DLL from the package.  See inner exception.", inner));
            return Helpers.ThrowOnFailure(() => Assembly.Load(dllbytes),
                (inner) => new AssemblyLoadFailureException(feature.PackageIdentifier, feature.FeatureIdentifier, feature.Name, dllName, "Unable to load the assembly.", inner));
        }
        /// <summary>
        /// Because the timestamp is part of the key, a feature whose timestamp changes counts as
        /// new and its DLL is loaded again. The earlier assembly stays in the dictionary.
        /// </summary>
        private class AssemblyIdentifier : System.IEquatable<AssemblyIdentifier>
        {
            public UniqueIdentifier PackageIdentifier { get; }
            public UniqueIdentifier FeatureIdentifier { get; }
            public long Timestamp { get; }
            public string FeatureName { get; }
            public string DllName { get; }

            public AssemblyIdentifier(UniqueIdentifier packageIdentifier, UniqueIdentifier featureIdentifier, long timestamp, string featureName, string dllName)
            {
                this.PackageIdentifier = packageIdentifier;
                this.FeatureIdentifier = featureIdentifier;
                this.Timestamp = timestamp;
                this.FeatureName = featureName;
                this.DllName = dllName;
            }

            public override bool Equals(object obj)
            {
                return this.Equals(obj as AssemblyIdentifier);
            }

            /// <summary>
            /// String parts are compared with ==, which is ordinal and case-sensitive, so DLL names
            /// that differ only in case make distinct keys. A null other gives false.
            /// </summary>
            public bool Equals(AssemblyIdentifier other)
            {
                return other != null &&
                       EqualityComparer<UniqueIdentifier>.Default.Equals(this.PackageIdentifier, other.PackageIdentifier) &&
                       EqualityComparer<UniqueIdentifier>.Default.Equals(this.FeatureIdentifier, other.FeatureIdentifier) &&
                       this.Timestamp == other.Timestamp &&
                       this.FeatureName == other.FeatureName &&
                       this.DllName == other.DllName;
            }

            /// <summary>
            /// Mixes in exactly the fields that Equals compares, so equal keys always hash alike,
            /// as the dictionary requires.
            /// </summary>
            public override int GetHashCode()
            {
                int hashCode = 1267692175;
                hashCode = (hashCode * -1521134295) + EqualityComparer<UniqueIdentifier>.Default.GetHashCode(this.PackageIdentifier);
                hashCode = (hashCode * -1521134295) + EqualityComparer<UniqueIdentifier>.Default.GetHashCode(this.FeatureIdentifier);
                hashCode = (hashCode * -1521134295) + this.Timestamp.GetHashCode();
                hashCode = (hashCode * -1521134295) + EqualityComparer<string>.Default.GetHashCode(this.FeatureName);
                hashCode = (hashCode * -1521134295) + EqualityComparer<string>.Default.GetHashCode(this.DllName);
                return hashCode;
            }

            public static AssemblyIdentifier FromFeatureAndDllName(Feature feature, string dllName)
            {
                return new AssemblyIdentifier(feature.PackageIdentifier, feature.FeatureIdentifier, feature.Timestamp, feature.Name, dllName);
            }
        }
    }
}
