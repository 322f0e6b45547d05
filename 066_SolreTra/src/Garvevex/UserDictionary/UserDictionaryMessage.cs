using SolreTra.Garvevex.BACnet;
using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.UserDictionary
{
    /// <summary>
    /// A message object for managing user dictionaries between the client and the server.
    /// </summary>
    public class UserDictionaryMessage : IEquatable<UserDictionaryMessage>, IBACnetEncodable<UserDictionaryMessage>
    {
        /// <summary>
        /// The Object Identifier.
        /// </summary>
        private static uint OID = 0xFFFF;

        /// <summary>
        /// The Set Name tag number.
        /// </summary>
        private const byte TAG_SET_NAME = 0;

        /// <summary>
        /// The Archive Name tag number.
        /// </summary>
        private const byte TAG_ARCHIVE_NAME = 1;

        /// <summary>
        /// The Reference tag number.
        /// </summary>
        private const byte TAG_REFERENCE = 2;

        /// <summary>
        /// The State tag number.
        /// </summary>
        private const byte TAG_STATUS = 3;

        /// <summary>
        /// The Customer Id tag number.
        /// </summary>
        private const byte TAG_CUSTOMER_ID = 4;

        private readonly Encoder encoder;

        /// <summary>
        /// Initializes a new instance of the <see cref="UserDictionaryMessage"/> class.
        /// </summary>
        /// <param name="dictionarySet">The dictionary set.</param>
        /// <param name="dictionaryId">The dictionary identifier. OID = 0xFFFF</param>
        /// <param name="twoState">if set to <c>true</c> [two state].</param>
        /// <param name="name">The name.</param>
        /// <param name="archiveName">Name of the archive.</param>
        /// <param name="customerId">The customer identifier.</param>
        /// <param name="siteDeviceFQR">The site device FQR attribute.</param>
        /// <exception cref="ArgumentNullException">dictionarySet parameter cannot be null</exception>
        public UserDictionaryMessage(IList<EnumEntry> dictionarySet,
                                     uint dictionaryId,
                                     bool twoState,
                                     string name,
                                     string archiveName,
                                     string customerId,
                                     string siteDeviceFQR)
        {
            // Only the list is checked. The string fields may be null, and a null one is left out
            // of the encoding.
            if (dictionarySet == null)
            {
                throw new ArgumentNullException("dictionarySet parameter cannot be null");
            }

            // The entries are copied into a new encodable list, so the message works with that
            // list and not the caller's one.
            DictionarySet = new BACnetEncodableList<EnumEntry>(dictionarySet);
            Name = name;
            DictionaryId = dictionaryId;
            TwoState = twoState;
            ArchiveName = archiveName;
            CustomerId = customerId;
            SiteDeviceFQR = siteDeviceFQR;
            encoder = new Encoder();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UserDictionaryMessage"/> class.
        /// </summary>
        /// <param name="dictionaryId">The dictionary identifier. OID = 0xFFFF.</param>
        public UserDictionaryMessage(uint dictionaryId)
        {
            // This constructor starts with an empty list and leaves the name, archive, customer
            // and reference strings null, so none of them is written when encoding.
            DictionarySet = new BACnetEncodableList<EnumEntry>();
            DictionaryId = dictionaryId;
            encoder = new Encoder();
        }

        /// <summary>
        /// Gets the dictionary set.
        /// </summary>
        /// <value>
        /// The dictionary set.
        /// </value>
        public BACnetEncodableList<EnumEntry> DictionarySet { get; private set; }

        /// <summary>
        /// Gets the dictionary identifier.
        /// </summary>
        /// <value>
        /// The dictionary identifier.
        /// </value>
        public uint DictionaryId { get; private set; }

        /// <summary>
        /// Gets a value indicating whether [two state].
        /// </summary>
        /// <value>
        /// <c>true</c> if [two state]; otherwise, <c>false</c>.
        /// </value>
        public bool TwoState { get; private set; }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; private set; }

        /// <summary>
        /// Gets the name of the archive.
        /// </summary>
        /// <value>
        /// The name of the archive.
        /// </value>
        public string ArchiveName { get; private set; }

        /// <summary>
        /// Gets the customer identifier.
        /// </summary>
        /// <value>
        /// The customer identifier.
        /// </value>
        public string CustomerId { get; private set; }

        /// <summary>
        /// Gets the site device FQR attribute.
        /// </summary>
        /// <value>
        /// The site device FQR attribute.
        /// </value>
        public string SiteDeviceFQR { get; private set; }

        /// <summary>
        /// Encodes the current instance.
        /// </summary>
        public byte[] Encode()
        {
            // The array holds this message alone, with the record count first.
            var writer = new BACnetWriter();
            encoder.Encode(this, writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Encodes the current instance.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            encoder.Encode(this, writer);
        }

        /// <summary>
        /// Decodes the specified encoded payload.
        /// </summary>
        /// <param name="encodedPayload">The encoded payload.</param>
        public static new UserDictionaryMessage Decode(byte[] encodedPayload)
        {
            var encoder = new Encoder();
            return encoder.Decode(encodedPayload);
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        public static new UserDictionaryMessage Decode(BACnetReader reader)
        {
            var encoder = new Encoder();
            return encoder.Decode(reader);
        }

        #region Inherited from Object

        /// <summary>
        /// Inherited from Object.
        /// </summary>
        public override bool Equals(object obj)
        {
            return Compare(obj);
        }

        /// <summary>
        /// Inherited from Object.
        /// </summary>
        public override int GetHashCode()
        {
            // This fold covers the same seven fields Compare checks, so equal messages give equal
            // hashes. TwoState contributes 1231 or 1237 so that true and false hash differently.
            int hash = 1;
            hash = (31 * hash) + (ArchiveName == null ? 0 : ArchiveName.GetHashCode());
            hash = (31 * hash) + (CustomerId == null ? 0 : CustomerId.GetHashCode());
            hash = (31 * hash) + (SiteDeviceFQR == null ? 0 : SiteDeviceFQR.GetHashCode());
            hash = (31 * hash) + ((int)(DictionaryId ^ (DictionaryId >> 32)));
            // The list adds its own hash code, so equal messages hash alike only when equal lists
            // give equal hashes.
            hash = (31 * hash) + (DictionarySet == null ? 0 : DictionarySet.GetHashCode());
            hash = (31 * hash) + (Name == null ? 0 : Name.GetHashCode());
            hash = (31 * hash) + (TwoState ? 1231 : 1237);
            return hash;
        }

        /// <summary>
        /// Returns a value that indicates whether the values of the specified message are equal to the values of this instance.
        /// </summary>
        /// <param name="other">The other UserDictionaryMessage.</param>
        /// <returns>True if the values of both instances are equal; otherwise, False.</returns>
        public bool Equals(UserDictionaryMessage other)
        {
            return Compare(other);
        }

        #endregion Inherited from Object

        #region IBACnetEncodable

        /// <summary>
        /// Gets an encoder appropriate for this instance.
        /// </summary>
        public IBACnetEncoder<UserDictionaryMessage> GetEncoder()
        {
            return encoder;
        }

        #endregion IBACnetEncodable

        /// <summary>
        /// Compares the specified object to this object's private members.
        /// </summary>
        /// <param name="obj">The object.</param>
        /// <returns>True if equal, False if not.</returns>
        private bool Compare(object obj)
        {
            // The operands are typed as object here, so this is a reference check.
            if (this == obj)
            {
                return true;
            }

            if (obj == null)
            {
                return false;
            }

            if (!(obj is UserDictionaryMessage))
            {
                return false;
            }

            var other = (UserDictionaryMessage)obj;

            // For every reference field, a null matches only a null, and a non-null value is
            // compared with Equals.
            if (ArchiveName == null)
            {
                if (other.ArchiveName != null)
                {
                    return false;
                }
            }
            else if (!ArchiveName.Equals(other.ArchiveName))
            {
                return false;
            }

            if (CustomerId == null)
            {
                if (other.CustomerId != null)
                {
                    return false;
                }
            }
            else if (!CustomerId.Equals(other.CustomerId))
            {
                return false;
            }

            if (SiteDeviceFQR == null)
            {
                if (other.SiteDeviceFQR != null)
                {
                    return false;
                }
            }
            else if (!SiteDeviceFQR.Equals(other.SiteDeviceFQR))
            {
                return false;
            }

            if (DictionaryId != other.DictionaryId)
            {
                return false;
            }

            // List equality is delegated to BACnetEncodableList.Equals, so element order and
            // comparison follow that type.
            if (DictionarySet == null)
            {
                if (other.DictionarySet != null)
                {
                    return false;
                }
            }
            else if (!DictionarySet.Equals(other.DictionarySet))
            {
                return false;
            }

            if (Name == null)
            {
                if (other.Name != null)
                {
                    return false;
                }
            }
            else if (!Name.Equals(other.Name))
            {
                return false;
            }

            if (TwoState != other.TwoState)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// A private class for supporting a BACnet encoder/decoder this class.
        /// </summary>
        private class Encoder : BACnetEncoder<UserDictionaryMessage>
        {
            public override void Encode(UserDictionaryMessage data, BACnetWriter writer)
            {
                // The count written here is taken from the list at encode time. Decode reads it
                // and discards it, because the list carries its own encoding at the end.
                writer.WriteUnsignedAP((uint)data.DictionarySet.Count); // record count
                writer.WriteEnumAP(data.DictionaryId);
                // The same OID is written for every message. Decode reads it back and ignores it.
                writer.WriteUnsignedAP(OID);
                writer.WriteBooleanAP(data.TwoState);

                // Each optional string is written only when non-null, under its own context tag,
                // in the order set name, archive name, reference, then customer id. Decode peeks
                // for the tags in this same order, so a field written out of order would be missed
                // when decoding.
                if (data.Name != null)
                {
                    writer.WriteStringCS(data.Name, TAG_SET_NAME);
                }

                if (data.ArchiveName != null)
                {
                    writer.WriteStringCS(data.ArchiveName, TAG_ARCHIVE_NAME);
                }

                if (data.SiteDeviceFQR != null)
                {
                    writer.WriteStringCS(data.SiteDeviceFQR, TAG_REFERENCE);
                }

                if (data.CustomerId != null)
                {
                    writer.WriteStringCS(data.CustomerId, TAG_CUSTOMER_ID);
                }

                // The entry list comes last, after all the optional context-tagged strings.
                data.DictionarySet.Encode(writer);
            }

            public override UserDictionaryMessage Decode(BACnetReader reader)
            {
                // The record count is read and discarded. The entry count comes from the list
                // decoded at the end.
                reader.ReadUnsignedAP();
                var dictionaryId = reader.ReadEnumAP();
                // The OID value is read and discarded.
                reader.ReadUnsignedAP();
                var twoState = reader.ReadBooleanAP();

                string setName = null;
                string archiveName = null;
                string deviceId = null;
                string customerId = null;

                // Each peek only looks at the next tag. An absent optional field leaves its local
                // null and the next check moves on, and a null string is never encoded.
                if (reader.PeekAtTagNumberCS() == TAG_SET_NAME)
                {
                    setName = reader.ReadStringCS(TAG_SET_NAME);
                }

                if (reader.PeekAtTagNumberCS() == TAG_ARCHIVE_NAME)
                {
                    archiveName = reader.ReadStringCS(TAG_ARCHIVE_NAME);
                }

                if (reader.PeekAtTagNumberCS() == TAG_REFERENCE)
                {
                    deviceId = reader.ReadStringCS(TAG_REFERENCE);
                }

                if (reader.PeekAtTagNumberCS() == TAG_CUSTOMER_ID)
                {
                    customerId = reader.ReadStringCS(TAG_CUSTOMER_ID);
                }

                // This needs the reader to be just past the last optional string, which holds only
                // if the fields arrived in the tag order above.
                var entryList = BACnetEncodableList<EnumEntry>.Decode(reader);

                // Decoding goes through the public constructor. A decoded message therefore holds
                // a fresh copy of the list and passes the null check.
                return new UserDictionaryMessage(entryList, dictionaryId, twoState, setName, archiveName, customerId, deviceId);
            }
        }
    }
}
