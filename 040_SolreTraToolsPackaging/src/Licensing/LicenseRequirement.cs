using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Packaging.Licensing
{
    /// <summary>
    /// Represents the information that exists inside a license for a product.
    /// </summary>
    public class LicenseRequirement
    {
        public string LicenseType { get; }
        public string FeatureName { get; }
        public string FeatureVersion { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="LicenseRequirement"/> class.
        /// </summary>
        /// <param name="licenseType">Type of the license.</param>
        /// <param name="featureName">Name of the feature.</param>
        /// <param name="featureVersion">The feature version.</param>
        public LicenseRequirement(string licenseType, string featureName, string featureVersion)
        {
            // A null license type is allowed and means any type when passed to Matches.
            LicenseType = licenseType;
            FeatureName = featureName.ThrowOnNullArgument(nameof(featureName));
            FeatureVersion = featureVersion.ThrowOnNullArgument(nameof(featureVersion));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LicenseRequirement"/> class.
        /// </summary>
        /// <param name="featureName">Name of the feature.</param>
        /// <param name="featureVersion">The feature version.</param>
        public LicenseRequirement(string featureName, string featureVersion)
        {
            LicenseType = null;
            FeatureName = featureName.ThrowOnNullArgument(nameof(featureName));
            FeatureVersion = featureVersion.ThrowOnNullArgument(nameof(featureVersion));
        }

        public override bool Equals(object obj)
        {
            var requirement = obj as LicenseRequirement;

            return requirement != null && (requirement.LicenseType == LicenseType && requirement.FeatureName == FeatureName && requirement.FeatureVersion == FeatureVersion);
        }

        /// <summary>
        /// Verify if the current requirement matches the one that is passed in.
        /// </summary>
        /// <param name="requirement">The one to match.</param>
        /// <returns></returns>
        public bool Matches(LicenseRequirement requirement)
        {
            // The argument's null LicenseType acts as a wildcard, but this instance's null
            // LicenseType does not. Matching is therefore one-way: a typed instance matches an
            // untyped argument, but not the reverse.
            if (requirement.LicenseType != null && LicenseType != requirement.LicenseType)
            {
                //Fail because both are not the same edition and it's a requirement.
                return false;
            }

            return requirement.FeatureName == FeatureName && requirement.FeatureVersion == FeatureVersion;
        }

        private static string WrapAndEscape(string s)
        {
            // Doubling inner quotes keeps ':' and '@' outside the quoted values as unambiguous
            // separators. For example, it's becomes 'it''s'. A null string is never passed,
            // because LicenseType is checked first.
            return $"'{s.Replace("'", "''")}'";
        }

        /// <summary>
        /// Serializes the specified requirement to the stream / licensefile.
        /// </summary>
        /// <param name="stream">The stream.</param>
        public void SerializeLicense(Stream stream)
        {
            var featureName = Encoding.UTF8.GetBytes(WrapAndEscape(FeatureName));
            var featureVersion = Encoding.UTF8.GetBytes(WrapAndEscape(FeatureVersion));

            // This writes the same text as ToString, UTF-8 encoded without a BOM. The stream is
            // neither flushed nor closed.
            if (LicenseType != null)
            {
                var licenseType = Encoding.UTF8.GetBytes(WrapAndEscape(LicenseType));

                stream.Write(licenseType, 0, licenseType.Length);
                stream.WriteByte((byte)':');
            }

            stream.Write(featureName, 0, featureName.Length);
            stream.WriteByte((byte)'@');
            stream.Write(featureVersion, 0, featureVersion.Length);
        }

        public override string ToString()
        {
            return LicenseType == null ? $"{WrapAndEscape(FeatureName)}@{WrapAndEscape(FeatureVersion)}" : $"{WrapAndEscape(LicenseType)}:{WrapAndEscape(FeatureName)}@{WrapAndEscape(FeatureVersion)}";
        }

        public override int GetHashCode()
        {
            var hashCode = -1871446295;

            // A null LicenseType hashes to 0 here, which keeps the hash consistent with Equals
            // treating two nulls as equal. The multiply-add wraps around on overflow in the
            // default unchecked context.
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(LicenseType);
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(FeatureName);
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(FeatureVersion);

            return hashCode;
        }

        public static bool operator ==(LicenseRequirement requirement1, LicenseRequirement requirement2)
        {
            // EqualityComparer handles null operands before calling Equals. Calling == on the
            // operands here would recurse back into this operator.
            return EqualityComparer<LicenseRequirement>.Default.Equals(requirement1, requirement2);
        }

        public static bool operator !=(LicenseRequirement requirement1, LicenseRequirement requirement2)
        {
            return !(requirement1 == requirement2);
        }
    }
}
