/*
 * Immutable identifier that pairs a RadioType value with a version and compares by value through
 * Equals, GetHashCode and the == and != operators, so it can serve as a dictionary or set key.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
    public class RadioIdentifier : IEquatable<RadioIdentifier>
    {
        public RadioIdentifier(RadioType radioType, uint version)
        {
            Type = radioType;
            Version = version;
        }

        public RadioType Type { get; }
        public uint Version { get; }

        public override string ToString()
        {
            // Uses Type's own ToString output, followed by a colon and the version.
            return $"{Type}:{Version}";
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as RadioIdentifier);
        }

        public bool Equals(RadioIdentifier other)
        {
            return other != null &&
                   Type == other.Type &&
                   Version == other.Version;
        }

        public override int GetHashCode()
        {
            var hashCode = -1112319159;
            // Both fields that Equals compares feed the hash, so equal instances always hash
            // alike. Adding a field to Equals needs a matching line here.
            hashCode = hashCode * -1521134295 + Type.GetHashCode();
            hashCode = hashCode * -1521134295 + Version.GetHashCode();
            return hashCode;
        }

        public static bool operator ==(RadioIdentifier left, RadioIdentifier right)
        {
            return EqualityComparer<RadioIdentifier>.Default.Equals(left, right);
        }

        public static bool operator !=(RadioIdentifier left, RadioIdentifier right)
        {
            return !(left == right);
        }
    }
}
