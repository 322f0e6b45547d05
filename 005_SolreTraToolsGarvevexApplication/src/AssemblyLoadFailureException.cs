/*
 * Exception for a DLL that could not be opened, read or loaded from a package feature. Beside the
 * message it records the package and feature identifiers, the feature name and the file name. It
 * supports runtime serialization: GetObjectData stores each extra field under a fixed name, and
 * the serialization constructor reads the same names back.
 */
using System;
using System.Runtime.Serialization;
using SolreTra.Tools.Packaging;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    [Serializable]
    public class AssemblyLoadFailureException : Exception
    {
        public UniqueIdentifier Package { get; }
        public UniqueIdentifier Feature { get; }
        public string FeatureName { get; }
        public string Filename { get; }
        public AssemblyLoadFailureException(UniqueIdentifier packageIdentifier, UniqueIdentifier featureIdentifier, string featureName, string filename, string message) : base(message)
        {
            this.Package = packageIdentifier;
            this.Feature = featureIdentifier;
            this.Filename = filename;
            this.FeatureName = featureName;
        }
        public AssemblyLoadFailureException(UniqueIdentifier packageIdentifier, UniqueIdentifier featureIdentifier, string featureName, string filename, string message, Exception innerException) : base(message, innerException)
        {
            this.Package = packageIdentifier;
            this.Feature = featureIdentifier;
            this.Filename = filename;
            this.FeatureName = featureName;
        }
        /// <summary>
        /// Identifiers are stored as strings and parsed back only when present. An exception
        /// serialized with no package or feature therefore comes back with those properties null.
        /// </summary>
        protected AssemblyLoadFailureException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            string package = info.GetString("Package");
            if (package != null) this.Package = UniqueIdentifier.Parse(package);
            string feature = info.GetString("Feature");
            if (feature != null) this.Feature = UniqueIdentifier.Parse(feature);
            this.Filename = info.GetString("Filename");
            this.FeatureName = info.GetString("FeatureName");
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // A null identifier is written as a null string, which the serialization constructor
            // skips instead of parsing.
            info.AddValue("Package", this.Package?.ToString(), typeof(string));
            info.AddValue("Feature", this.Feature?.ToString(), typeof(string));
            info.AddValue("Filename", this.Filename, typeof(string));
            info.AddValue("FeatureName", this.FeatureName, typeof(string));
        }
    }
}
