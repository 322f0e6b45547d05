/*
 * Immutable identifier that pairs an interface name with a revision and compares by value. Equals,
 * GetHashCode and the operators all use both fields, so equal pairs land on the same hash key.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
    public class InterfaceIdentifier : IEquatable<InterfaceIdentifier>
    {
        public InterfaceIdentifier(string name, uint revision)
        {
            Name = name;
            Revision = revision;
        }

        public string Name { get; }
        public uint Revision { get; }

        public override string ToString()
        {
            return $"{Name}:{Revision}";
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as InterfaceIdentifier);
        }

        public bool Equals(InterfaceIdentifier other)
        {
            // Null names are allowed: two null names count as equal, and the default string
            // comparer hashes null without throwing.
            return other != null &&
                   Name == other.Name &&
                   Revision == other.Revision;
        }

        public override int GetHashCode()
        {
            var hashCode = -37129170;
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Name);
            hashCode = hashCode * -1521134295 + Revision.GetHashCode();
            return hashCode;
        }

        public static bool operator ==(InterfaceIdentifier left, InterfaceIdentifier right)
        {
            // The default comparer treats two nulls as equal and one null as unequal before
            // calling Equals, which keeps the null checks in Equals from recursing.
            return EqualityComparer<InterfaceIdentifier>.Default.Equals(left, right);
        }

        public static bool operator !=(InterfaceIdentifier left, InterfaceIdentifier right)
        {
            return !(left == right);
        }
    }
}
