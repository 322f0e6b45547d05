/*
 * Holds a host name and a tree identifier that together request a navigation tree, and converts
 * them to and from BACnet bytes. Encoding writes the host name as an application-tagged string,
 * then the identifier's own encoding. Decoding reads the same two fields in the same order and
 * builds the object through the constructor, so its null checks also apply to decoded data.
 * Equality and hashing use both fields.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
   /// <summary>
   /// Represents a request for navigation metadata from a BACnet network.
   /// </summary>
   public sealed class LegacyGetTreeRequest : IEquatable<LegacyGetTreeRequest>,
                                        IBACnetEncodable<LegacyGetTreeRequest>
   {
      /// <summary>
      /// Initializes a new instance of the <see cref="LegacyGetTreeRequest"/> class.
      /// </summary>
      /// <param name="hostName">The name of the host to get a navigation tree from.</param>
      /// <param name="treeId">The tree identifier.</param>
      /// <exception cref="System.ArgumentNullException">
      /// hostname
      /// or
      /// treeId
      /// </exception>
      public LegacyGetTreeRequest(string hostName, TreeIdentifier treeId)
      {
         // Rejecting nulls here lets Equals, GetHashCode and Encode dereference both properties
         // without further checks.
         if (hostName == null) throw new ArgumentNullException("hostName");
         if (treeId == null) throw new ArgumentNullException("treeId");
         this.HostName = hostName;
         this.TreeIdentifier = treeId;
      }


      /// <summary>
      /// Gets the tree id.
      /// </summary>
      public TreeIdentifier TreeIdentifier { get; private set; }

      public string HostName { get; private set; }

      #region IEquatable<LegacyGetTreeRequest> Members

      public bool Equals(LegacyGetTreeRequest other)
      {
         if (other == null) return false;
         // String.Equals(string) compares ordinally, so host names that differ only in case are
         // not equal.
         return HostName.Equals(other.HostName) &&
                TreeIdentifier.Equals(other.TreeIdentifier);
      }

      public override bool Equals(object obj)
      {
         if (obj == null) return false;
         if (ReferenceEquals(this, obj)) return true;
         if (obj.GetType() != typeof(LegacyGetTreeRequest)) return false;
         return Equals((LegacyGetTreeRequest)obj);
      }

      public override int GetHashCode()
      {
         // Both fields feed the hash, matching Equals, and multiplying one side by 397 keeps the
         // xor from treating the two hashes symmetrically.
         return TreeIdentifier.GetHashCode() * 397 ^ HostName.GetHashCode();
      }

      #endregion

      #region IBACnetEncoder Members

      public void Encode(BACnetWriter writer)
      {
         // Field order is the wire format: Decode reads the host name first and the identifier
         // second, so the two methods must change together.
         writer.WriteStringAP(HostName);
         TreeIdentifier.Encode(writer);
      }

      public byte[] Encode()
      {
         BACnetWriter writer = new BACnetWriter();
         Encode(writer);
         return writer.ToArray();
      }

      public static LegacyGetTreeRequest Decode(BACnetReader reader)
      {
         string location = reader.ReadStringAP();
         TreeIdentifier treeId = TreeIdentifier.Decode(reader);
         return new LegacyGetTreeRequest(location, treeId);
      }

      /// <summary>
      /// Wraps the payload in a reader and decodes from its start.
      /// </summary>
      public static LegacyGetTreeRequest Decode(byte[] payload)
      {
         return Decode(new BACnetReader(payload));
      }

      #endregion

      #region IBACnetEncodable<NavTree> Members

      /// <summary>
      /// Returns a new encoder on each call; it delegates to the instance Encode and the static
      /// Decode above.
      /// </summary>
      public IBACnetEncoder<LegacyGetTreeRequest> GetEncoder()
      {
         return new Encoder();
      }

      #endregion

      #region Nested Types
      /// <summary>
      /// Helper class for the encoder.
      /// </summary>
      private class Encoder : BACnetEncoder<LegacyGetTreeRequest>
      {
         public override void Encode(LegacyGetTreeRequest data, BACnetWriter writer)
         {
            data.Encode(writer);
         }

         public override LegacyGetTreeRequest Decode(BACnetReader reader)
         {
            return LegacyGetTreeRequest.Decode(reader);
         }
      }
      #endregion
   }
}
