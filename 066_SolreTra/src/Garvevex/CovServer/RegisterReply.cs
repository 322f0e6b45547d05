/*
 * Wraps a BACnet-encodable list of RegisterReplyObject items and gives it value equality and a
 * binary form. Every constructor and Decode path ends in the private constructor. Equality,
 * hashing, text and encoding all go to the inner list. The nested Encoder lets generic code handle
 * this type through IBACnetEncoder.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.CovServer
{
    public class RegisterReply : IBACnetEncodable<RegisterReply>, IEquatable<RegisterReply>
    {
        /// <summary>
        /// A shared zero-length array that the parameterless constructor passes on, giving a reply
        /// with no objects.
        /// </summary>
        private static readonly RegisterReplyObject[] EmptyList = new RegisterReplyObject[0];

        private readonly BACnetEncodableList<RegisterReplyObject> objs;

        public RegisterReply()
            : this (EmptyList)
        {
        }

        public RegisterReply(IList<RegisterReplyObject> objects)
            : this( new BACnetEncodableList<RegisterReplyObject>( objects ) )
        {
        }

        /// <summary>
        /// Both public constructors and Decode end here, so objs is never null once construction
        /// succeeds.
        /// </summary>
        private RegisterReply(BACnetEncodableList<RegisterReplyObject> objects)
        {
            if (objects == null)
            {
                throw new ArgumentNullException( "objects" );
            }
            objs = objects;
        }

        // IList<RegisterReplyObject> is already read-only, so we can just expose it as a public property
        public IList<RegisterReplyObject> Objects
        {
            get
            {
                return objs;
            }
        }

        public void ForEachObject( Action<RegisterReplyObject> action )
        {
            foreach (RegisterReplyObject o in objs)
            {
                action( o );
            }
        }

        /// <summary>
        /// A null other gives false. Otherwise the result is the inner list's own Equals, and
        /// GetHashCode uses the same list so equal replies hash alike.
        /// </summary>
        public bool Equals( RegisterReply other )
        {
            return other != null && objs.Equals( other.objs );
        }

        public override bool Equals( object obj )
        {
            return Equals( obj as RegisterReply );
        }

        public override int GetHashCode()
        {
            return objs.GetHashCode();
        }

        public override string ToString()
        {
            return objs.ToString();
        }

        #region BACnetEncodable members

        public IBACnetEncoder<RegisterReply> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Writes into a new BACnetWriter and returns its bytes, using the same Encode(writer) path
        /// that Decode(byte[]) reads back.
        /// </summary>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode( writer );
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            objs.Encode( writer );
        }

        public static RegisterReply Decode(byte[] payload)
        {
            return Decode( new BACnetReader( payload ) );
        }

        public static RegisterReply Decode(BACnetReader reader)
        {
            return new RegisterReply( BACnetEncodableList<RegisterReplyObject>.Decode( reader ) );
        }

        /// <summary>
        /// Stateless adapter: it forwards to the instance Encode and the static Decode, so it adds
        /// no format of its own.
        /// </summary>
        private sealed class Encoder : BACnetEncoder<RegisterReply>
        {
            public override void Encode( RegisterReply data, BACnetWriter writer )
            {
                data.Encode( writer );
            }

            public override RegisterReply Decode( BACnetReader reader )
            {
                return RegisterReply.Decode( reader );
            }
        }
        #endregion
    }
}
