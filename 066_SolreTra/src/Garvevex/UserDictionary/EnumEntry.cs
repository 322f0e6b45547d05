using SolreTra.Garvevex.BACnet;
using System;

namespace SolreTra.Garvevex.UserDictionary
{
    /// <summary>
    /// Represents an EnumEntry record which encapsulates the Dictionary Index AND Dictionary Value.
    /// </summary>
    public class EnumEntry : IEquatable<EnumEntry>, IBACnetEncodable<EnumEntry>
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="dictionaryIndex">The Dictionary Index.</param>
        /// <param name="dictionaryValue">The Dictionary Value.</param>
        /// <exception cref="ArgumentNullException">Invalid data in UserDictionaryInfo.</exception>
        public EnumEntry(uint dictionaryIndex, string dictionaryValue)
        {
            // An empty string is rejected along with null, so decoding a record whose string is
            // empty throws here rather than returning an entry.
            if (string.IsNullOrEmpty(dictionaryValue))
            {
                string msg = "Invalid data in UserDictionaryInfo. Value must be a non-null non-empty string.";
                throw new ArgumentNullException(msg);
            }

            // The properties have private setters, so the index and value fixed here stay fixed
            // for the life of the entry.
            DictionaryIndex = dictionaryIndex;
            DictionaryValue = dictionaryValue;
            // Each instance keeps its own encoder, which GetEncoder returns and both Encode
            // overloads use.
            encoder = new Encoder();
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <remarks>
        ///  Initializes the Dictionary Index to 0 and the DictionaryValue to a empty string.
        /// </remarks>
        public EnumEntry()
        {
            // This constructor skips the non-empty check, so it is the only way to get an entry
            // whose value is an empty string.
            DictionaryIndex = 0;
            DictionaryValue = string.Empty;
            encoder = new Encoder();
        }

        /// <summary>
        /// Gets the dictionary index.
        /// </summary>
        /// <value>
        /// The dictionary index.
        /// </value>
        public uint DictionaryIndex { get; private set; }

        /// <summary>
        /// Gets the dictionary value.
        /// </summary>
        /// <value>
        /// The dictionary value.
        /// </value>
        public string DictionaryValue { get; private set; }

        /// <summary>
        /// Returns a value that indicates whether the values of the specified entry are equal to the values of this instance.
        /// </summary>
        /// <param name="other">The other EnumEntry.</param>
        /// <returns>
        /// 	<c>true</c> if the values of both instances are equal; otherwise, <c>false</c>.
        /// </returns>
        public bool Equals(EnumEntry other)
        {
            // Typed and untyped equality both go through Compare, so they always agree.
            return Compare(other);
        }

        #region IBACnetEncodable

        /// <summary>
        /// Gets an encoder appropriate for this instance.
        /// </summary>
        public IBACnetEncoder<EnumEntry> GetEncoder()
        {
            return encoder;
        }

        /// <summary>
        /// Encodes the current instance.
        /// </summary>
        public byte[] Encode()
        {
            // This writes into a fresh writer, so the returned array holds this entry alone with
            // nothing ahead of it.
            var writer = new BACnetWriter();
            encoder.Encode(this, writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Encodes the current instance.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            // This appends to the caller's writer, which is how a list or message embeds the entry
            // in a larger payload.
            encoder.Encode(this, writer);
        }

        /// <summary>
        /// Decodes a response value from the specified buffer.
        /// </summary>
        public static new EnumEntry Decode(byte[] encodedPayload)
        {
            // The static decoders need a new encoder because they run without an instance.
            var encoder = new Encoder();
            return encoder.Decode(encodedPayload);
        }

        /// <summary>
        /// Decodes a response value from the specified buffer.
        /// </summary>
        public static new EnumEntry Decode(BACnetReader reader)
        {
            var encoder = new Encoder();
            return encoder.Decode(reader);
        }

        #endregion IBACnetEncodable

        #region Inherited from Object

        /// <summary>
        /// Determines whether the specified <see cref="System.Object" />, is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="System.Object" /> to compare with this instance.</param>
        /// <returns>
        ///   <c>true</c> if the specified <see cref="System.Object" /> is equal to this instance; otherwise, <c>false</c>.
        /// </returns>
        public override bool Equals(object obj)
        {
            return Compare(obj);
        }

        /// <summary>
        /// Compares the other parameter.
        /// </summary>
        /// <param name="otherObj">The other object.</param>
        /// <returns>boolean</returns>
        private bool Compare(object otherObj)
        {
            // The operands are typed as object here, so this is a reference comparison and not a
            // call back into Equals.
            if (this == otherObj)
            {
                return true;
            }

            if (otherObj == null)
            {
                return false;
            }

            if (!(otherObj is EnumEntry))
            {
                return false;
            }

            var other = (EnumEntry)otherObj;

            // Index and value must both match. Comparing the index first avoids the string
            // comparison when the indexes already differ.
            if (DictionaryIndex != other.DictionaryIndex)
            {
                return false;
            }

            // Two null values count as equal, and a null never equals a non-null value.
            if (DictionaryValue == null)
            {
                if (other.DictionaryValue != null)
                {
                    return false;
                }
            }
            else if (!DictionaryValue.Equals(other.DictionaryValue))
            {
                return false;
            }

            return true;
        }

        public override int GetHashCode()
        {
            // This is a 31-multiplier fold over the same two fields Compare checks. Equal entries
            // therefore give equal hashes.
            int hash = 1;
            hash = (31 * hash) + ((int)(DictionaryIndex ^ (DictionaryIndex >> 32)));
            // ReSharper disable once NonReadonlyMemberInGetHashCode
            hash = (31 * hash) + (DictionaryValue == null ? 0 : DictionaryValue.GetHashCode());
            return hash;
        }

        #endregion Inherited from Object

        /// <summary>
        /// The encoder.
        /// </summary>
        private readonly Encoder encoder;

        /// <summary>
        /// The encoder class.
        /// </summary>
        public sealed class Encoder : BACnetEncoder<EnumEntry>
        {
            public override void Encode(EnumEntry data, BACnetWriter writer)
            {
                // The index goes first and the string second. Decode reads them in the same order,
                // so the two methods must change together.
                writer.WriteEnumAP(data.DictionaryIndex);
                writer.WriteStringAP(data.DictionaryValue);
            }

            public override EnumEntry Decode(BACnetReader reader)
            {
                var recordIndex = reader.ReadEnumAP();
                var recordValue = reader.ReadStringAP();
                // Decoding goes through the checking constructor, so a null or empty string on the
                // wire throws ArgumentNullException.
                return new EnumEntry(recordIndex, recordValue);
            }
        }
    }
}
