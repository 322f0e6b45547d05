using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// A request to sync archive with a given search result set.
    /// </summary>
    public sealed class ArchiveSyncRequest: IEquatable<ArchiveSyncRequest>, IBACnetEncodable<ArchiveSyncRequest>
    {
        /// <summary>
        /// Holds its own copy of the list, so later changes to the caller's list do not affect this
        /// request.
        /// </summary>
        private readonly IList<string> references;

        private const byte TagReferences = 1;

        /// <summary>
        /// Initializes a new instance of the <see cref="ArchiveSyncRequest"/> class.
        /// </summary>
        /// <param name="references">the references of the items to study</param>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="references"/> is <c>null</c>.</exception>
        public ArchiveSyncRequest(IList<string> references)
        {
            if (references == null)
            {
                throw new ArgumentNullException("references");
            }

            // copy references
            this.references = new List<string>(references);
        }
        
        /// <summary>
        /// Leaves references null and exists only for serializers; Encode and GetHashCode on such
        /// an instance throw.
        /// </summary>
        private ArchiveSyncRequest()
        {
        }

        /// <summary>
        /// The references of items to sync
        /// </summary>
        public IList<string> References 
        {
            // Returns the internal list itself, so callers can still change its contents.
            get { return references; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,"+ "Setting the References property is not supported"); }
        }

        /// <summary>
        /// Check if the specified <see cref="ArchiveSyncRequest"/> is equal to the current object
        /// </summary>
        /// <param name="obj">the <see cref="ArchiveSyncRequest"/> to compare to</param>
        /// <returns><c>true</c> if the specified <see cref="ArchiveSyncRequest"/> is equal to the current object; otherwise, <c>false</c></returns>
        public bool Equals(ArchiveSyncRequest obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Compares the contents through EnumerableHelper rather than the list references.
            return EnumerableHelper.Equals(obj.References, References);
        }

        /// <inheritdoc cref="object.Equals(object)"/>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
     
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            if (obj.GetType() != typeof(ArchiveSyncRequest))
            {
                return false;
            }
            return Equals((ArchiveSyncRequest)obj);
        }

        /// <inheritdoc cref="object.GetHashCode"/>
        public override int GetHashCode()
        {
            // Hashes the strings in order, matching the ordered comparison in Equals, so equal
            // instances hash alike.
            return EnumerableHelper.GetHashCode(references);
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.GetEncoder"/>
        public IBACnetEncoder<ArchiveSyncRequest> GetEncoder()
        {
            return new Encoder();
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.Encode()"/>
        public byte[] Encode()
        {
            var w = new BACnetWriter();
            Encode(w);
            return w.ToArray();
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.Encode(BACnetWriter)"/>
        public void Encode(BACnetWriter writer)
        {
            // Every reference is written as a string inside context tag 1. An empty list still
            // writes the open and close tags.
            writer.WriteOpenCS(TagReferences);
            foreach (string reference in references)
            {
                writer.WriteStringAP(reference);
            }
            writer.WriteCloseCS(TagReferences);
        }

        /// <summary>
        /// Decodes <see cref="ArchiveSyncRequest"/> from the specified <paramref name="payload"/>.
        /// </summary>
        /// <param name="payload">the payload to decode from. Cannot be <c>null</c></param>
        /// <returns>decoded <see cref="ArchiveSyncRequest"/></returns>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="payload"/> is <c>null</c>.</exception>
        /// <exception cref="SerializationException">Thrown when failed to decode the message from <paramref name="payload"/>.</exception>
        public static ArchiveSyncRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Decodes <see cref="ArchiveSyncRequest"/> from the specified <paramref name="reader"/>.
        /// </summary>
        /// <param name="reader">the reader to decode from. Cannot be <c>null</c></param>
        /// <returns>decoded <see cref="ArchiveSyncRequest"/></returns>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="reader"/> is <c>null</c>.</exception>
        /// <exception cref="SerializationException">Thrown when failed to decode the message from <paramref name="reader"/>.</exception>
        public static ArchiveSyncRequest Decode(BACnetReader reader)
        {
            // Reads the strings back from inside tag 1; the constructor then copies the resulting
            // list.
            var references = reader.ReadListCS<string>(TagReferences);
            return new ArchiveSyncRequest(references);
        }

        private class Encoder : BACnetEncoder<ArchiveSyncRequest>
        {
            public override void Encode(ArchiveSyncRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override ArchiveSyncRequest Decode(BACnetReader reader)
            {
                return ArchiveSyncRequest.Decode(reader);
            }
        }
    }
}
