/*
 * Models one attribute entry of a reply as an attribute id paired with either an alias, made of
 * high and low unsigned halves, or a status. Encode writes the id under context tag 2, then either
 * the two alias halves under tags 3 and 4 or the status under tag 5. Decode reads the id and peeks
 * at the next tag to take the same branch. The nested Encoder lets the generic encoding framework
 * reach the instance Encode and static Decode.
 */
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.CovServer
{
    /// <summary>
    /// Represents the stipulation of BacoWeb IE.  One stipulation per attribute
    /// whether inclusion or exclusion.
    /// </summary>
    public partial class RegisterReplyAttribute : IBACnetEncodable<RegisterReplyAttribute>, System.IEquatable<RegisterReplyAttribute>
    {
        #region Fields
        /// <summary>
        /// Context tag numbers shared by Encode and Decode; Decode tells the two forms apart only
        /// by whether tag 3 follows the id, so these values must stay distinct.
        /// </summary>
        private const byte TagId = 2;
        private const byte TagAliasHigh = 3;
        private const byte TagAliasLow = 4;
        private const byte TagStatus = 5;

        private readonly ClassAttr attributeId;
        private readonly OptionalElement<Alias> alias;
        private readonly OptionalElement<Status> status;
        #endregion

        /// <summary>
        /// The default instance has attribute id 0 and a zero alias, so it encodes in the alias
        /// form.
        /// </summary>
        public RegisterReplyAttribute() : this(0, (Alias)0ul)
        {
        }

        public RegisterReplyAttribute(ClassAttr attrId, Alias alias)
        {
            // Only the alias constructor rejects null; the status constructor takes whatever value
            // it is given.
            if (alias == null)
            {
                throw new System.ArgumentNullException("alias");
            }
            this.attributeId = attrId;
            this.alias = alias;
        }

        /// <summary>
        /// Assigns only the status element and leaves the alias element at its default.
        /// </summary>
        public RegisterReplyAttribute(ClassAttr attrId, Status status)
        {
            this.attributeId = attrId;
            this.status = status;
        }

        #region Public Methods

        public ClassAttr AttributeId
        {
            get { return attributeId; }
        }

        public Alias Alias
        {
            get { return alias.ValueOrDefault; }
        }

        public Status Status
        {
            get { return status.ValueOrDefault; }
        }

        public IBACnetEncoder<RegisterReplyAttribute> GetEncoder()
        {
            return new Encoder();
        }

        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteEnumCS(attributeId, TagId);
            // The alias form writes the high half before the low half, the same order in which
            // Decode reads them back.
            if (alias.HasValue)
            {
                writer.WriteUnsignedCS(Alias.AliasHigh, TagAliasHigh);
                writer.WriteUnsignedCS(Alias.AliasLow, TagAliasLow);
            }
            else
            {
                // Otherwise the status goes out under tag 5 in place of the alias halves.
                writer.WriteEnumCS(status.Value, TagStatus);
            }
        }

        public static RegisterReplyAttribute Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static RegisterReplyAttribute Decode(BACnetReader reader)
        {
            var attributeId = (ClassAttr)reader.ReadEnumCS(TagId);
            // Peeks without consuming. If tag 3 comes next, the entry is read as an alias; any
            // other tag is read as a status under tag 5.
            if (reader.PeekAtTagNumberCS() == TagAliasHigh)
            {
                var aliasHigh = reader.ReadUnsignedCS(TagAliasHigh);
                // The low half is read second from the wire but is passed first to the Alias
                // constructor.
                var alias = new Alias(reader.ReadUnsignedCS(TagAliasLow), aliasHigh);
                return new RegisterReplyAttribute(attributeId, alias);
            }
            var status = (Status)reader.ReadEnum16CS(TagStatus);
            return new RegisterReplyAttribute(attributeId, status);
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            if (!(obj is RegisterReplyAttribute))
                return false;

            // After the type test, the cast cannot fail, and the comparison is handed to the typed
            // Equals overload.
            RegisterReplyAttribute item = (RegisterReplyAttribute)obj;
            return Equals(item);
        }

        public override string ToString()
        {
            // Prints the id and both optional elements, including whichever one is unset.
            return string.Format("({0}, {1}, {2})", attributeId, alias, status);
        }
        #endregion
        /// <summary>
        /// Adapter from the framework's encoder interface to this class's own Encode and static
        /// Decode; GetEncoder creates a new one on every call.
        /// </summary>
        private sealed class Encoder : BACnetEncoder<RegisterReplyAttribute>
        {
            public override void Encode(RegisterReplyAttribute data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override RegisterReplyAttribute Decode(BACnetReader reader)
            {
                return RegisterReplyAttribute.Decode(reader);
            }
        }
    }
}
