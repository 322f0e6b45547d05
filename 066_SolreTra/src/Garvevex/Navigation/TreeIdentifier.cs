/*
 * Names a tree by a non-null name and a revision. It encodes them as a context-tagged string under
 * tag 0 followed by an unsigned value under tag 1. Decode reads them in the same order and
 * rebuilds through the constructor. Equality and hashing use both parts.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Names a navigation tree and its revision.
    /// </summary>
    public sealed class TreeIdentifier : IEquatable<TreeIdentifier>
    {
        private const byte TagName = 0;
        private const byte TagRevision = 1;

        private readonly string name;
        private readonly uint revision;

        public TreeIdentifier(string name, uint revision)
        {
            // Decode also goes through this constructor, so a decoded tree always has a name.
            if (name == null)
            {
                throw new ArgumentNullException("name");
            }

            this.name = name;
            this.revision = revision;
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringCS(name, TagName);
            writer.WriteUnsignedCS(revision, TagRevision);
        }

        public static TreeIdentifier Decode(BACnetReader reader)
        {
            string name = reader.ReadStringCS(TagName);
            return new TreeIdentifier(name, reader.ReadUnsignedCS(TagRevision));
        }

        public bool Equals(TreeIdentifier other)
        {
            return other != null && name == other.name && revision == other.revision;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as TreeIdentifier);
        }

        public override int GetHashCode()
        {
            // Multiplication binds tighter than ^, so this is (name hash × 397) XOR the revision
            // hash.
            return name.GetHashCode() * 397 ^ revision.GetHashCode();
        }

        public override string ToString()
        {
            // For name "Main" and revision 3 this gives "Main (3)".
            return name + " (" + revision + ")";
        }
    }
}
