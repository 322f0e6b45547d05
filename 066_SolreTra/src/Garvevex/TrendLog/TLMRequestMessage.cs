using System;
using BACnet = SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.TrendLog
{
    #region Class Doc
    /// <summary>
    /// This class represents the make up of a Trend Log Management System Request
    /// Message. It consists of QualifiedReference information, a user id, role id,
    /// and date/time ranges.
    /// </summary>
    /// \ingroup TLMClasses
    #endregion
    public class TLMRequestMessage 
        : IEquatable<TLMRequestMessage>, BACnet.IBACnetEncodable<TLMRequestMessage>
    {
        #region Attributes
        /// <summary>
        /// This attribute holds the audit/modification status.
        /// </summary>
        /// \ingroup TLMAttributes
        public bool Audit { get; }

        /// <summary>
        /// This attribute holds the ending date for log requests.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetDate? EndDate { get; }

        /// <summary>
        /// This attribute holds the ending time for log requests.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetTime? EndTime { get; }

        /// <summary>
        /// This attribute holds the qualified reference (rather than an object id number).
        /// </summary>
        /// \ingroup TLMAttributes
        public string Fqr { get; }

        /// <summary>
        /// This attribute holds the object id for the log being requested.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.ObjectIdentifier? ObjectId { get; }

        /// <summary>
        /// This attribute holds the role value.
        /// </summary>
        /// \ingroup TLMAttributes
        public long Role { get; }

        /// <summary>
        /// This attribute holds the date/time the log being requested starts.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetDate? StartDate { get; }

        /// <summary>
        /// This attribute holds the date/time the log being requested starts.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetTime? StartTime { get; }

        /// <summary>
        /// This attribute holds the user id of the originator of the request.
        /// </summary>
        /// \ingroup TLMAttributes
        public string UserId { get; }
        #endregion

        #region Class Data
        private readonly Encoder encoder;

        /// <summary>
        /// The tag numbers are reused across groups, so each is read by its position: user id 0,
        /// role 1 and audit 2 come first; then object id 0 or FQR 1; then the dates and times 2 to
        /// 5.
        /// </summary>
        private const byte TAG_AUDIT = 2;
        private const byte TAG_END_DATE = 4;
        private const byte TAG_END_TIME = 5;
        private const byte TAG_FQR = 1;
        private const byte TAG_OBJECT_ID = 0;
        private const byte TAG_ROLE = 1;
        private const byte TAG_START_DATE = 2;
        private const byte TAG_START_TIME = 3;
        private const byte TAG_USER_ID = 0;

        /// <summary>
        /// The defaults used by the short constructor for the user id, role and audit.
        /// </summary>
        private const bool AUDIT = true;
        private const ushort ROLE = 0;
        private const string USER_ID = "Garvevex";
        #endregion

        #region Public Methods
        #region Constructors/Operators
        /// <summary>
        /// Fills in the default user id, role and audit. Pass either objectId or fqr; when objectId
        /// is set, fqr is not encoded.
        /// </summary>
        public TLMRequestMessage(BACnet.ObjectIdentifier? objectId,
                                 string fqr,
                                 BACnet.BACnetDate? startDate,
                                 BACnet.BACnetTime? startTime,
                                 BACnet.BACnetDate? endDate,
                                 BACnet.BACnetTime? endTime)
        {
            UserId = USER_ID;
            Role = ROLE;
            Audit = AUDIT;
            ObjectId = objectId;
            Fqr = fqr;
            StartDate = startDate;
            StartTime = startTime;
            EndDate = endDate;
            EndTime = endTime;
            encoder = new Encoder();
        }

        /// <summary>
        /// The userId, role and audit given here are kept in the properties, compared by Equals
        /// and written by Encode.
        /// </summary>
        public TLMRequestMessage(string userId,
                                 long role,
                                 bool audit,
                                 BACnet.ObjectIdentifier? objectId,
                                 string fqr,
                                 BACnet.BACnetDate? startDate,
                                 BACnet.BACnetTime? startTime,
                                 BACnet.BACnetDate? endDate,
                                 BACnet.BACnetTime? endTime)
        {
            UserId = userId;
            Role = role;
            Audit = audit;
            ObjectId = objectId;
            Fqr = fqr;
            StartDate = startDate;
            StartTime = startTime;
            EndDate = endDate;
            EndTime = endTime;
            encoder = new Encoder();
        }
        #endregion Constructors/Operators

        #region Encoder/Decoders
        public byte[] Encode()
        {
            BACnet.BACnetWriter writer = new BACnet.BACnetWriter();
            encoder.Encode(this, writer);
            return writer.ToArray();
        }

        public void Encode(BACnet.BACnetWriter writer)
        {
            encoder.Encode(this, writer);
        }

        public static TLMRequestMessage Decode(byte[] encodedPayload)
        {
            return new Encoder().Decode(encodedPayload);
        }

        public static TLMRequestMessage Decode(BACnet.BACnetReader reader)
        {
            return new Encoder().Decode(reader);
        }
        #endregion Encoder/Decoders
        
        public override bool Equals(object obj)
        {
            return Compare(obj);
        }

        public override int GetHashCode()
        {
            int result = 1;
            result = 31 * result + Audit.GetHashCode();
            result = 31 * result + ((!EndDate.HasValue) ? 0 : EndDate.GetHashCode());
            result = 31 * result + ((!EndTime.HasValue) ? 0 : EndTime.GetHashCode());
            result = 31 * result + ((Fqr == null) ? 0 : Fqr.GetHashCode());
            result = 31 * result + ((!ObjectId.HasValue) ? 0 : ObjectId.GetHashCode());
            // Folds the 64-bit Role into 32 bits by XOR-ing the upper half onto the lower, so that
            // both halves affect the hash; for example, a role of 1 gives 1.
            result = 31 * result + (int)(Role ^ (Role >> 32));
            result = 31 * result + ((!StartDate.HasValue) ? 0 : StartDate.GetHashCode());
            result = 31 * result + ((!StartTime.HasValue) ? 0 : StartTime.GetHashCode());
            result = 31 * result + ((UserId == null) ? 0 : UserId.GetHashCode());
            return result;
        }

        public bool Equals(TLMRequestMessage other)
        {
            return Compare(other);
        }

        public BACnet.IBACnetEncoder<TLMRequestMessage> GetEncoder()
        {
            return encoder;
        }
        #endregion Public Methods

        #region Private Methods
        private bool Compare(object obj)
        {
            if (obj is null) return false;
            if (this == obj) return true;
            if (!(obj is TLMRequestMessage)) return false;
            TLMRequestMessage other = (TLMRequestMessage)obj;
            if (!Audit.Equals(other.Audit)) return false;
            if (Fqr == null)
            {
                if (other.Fqr != null) return false;
            }
            else if (!Fqr.Equals(other.Fqr)) return false;
            if (!ObjectId.Equals(other.ObjectId)) return false;
            if (Role != other.Role) return false;
            if (!StartDate.Equals(other.StartDate)) return false;
            if (!StartTime.Equals(other.StartTime)) return false;
            if (!EndDate.Equals(other.EndDate)) return false;
            if (!EndTime.Equals(other.EndTime)) return false;
            if (UserId == null)
            {
                if (other.UserId != null) return false;
            }
            else if (!UserId.Equals(other.UserId)) return false;
            return true;
        }
        #endregion Private Methods

        #region Sub-Classes
        private class Encoder : BACnet.BACnetEncoder<TLMRequestMessage>
        {
            public override void Encode(TLMRequestMessage data, BACnet.BACnetWriter writer)
            {
                // Write user id first
                writer.WriteStringCS(data.UserId, TAG_USER_ID);
                // Write role
                writer.WriteEnumCS((ushort)data.Role, TAG_ROLE);
                // Write audit boolean
                writer.WriteBooleanCS(data.Audit, TAG_AUDIT);

                // Write the correct object type
                if (data.ObjectId != null)
                {
                    // The object id takes priority over the FQR; a request with neither set writes
                    // a null string under tag 1.
                    writer.WriteObjectIdentifierCS(data.ObjectId.Value, TAG_OBJECT_ID);
                }
                else
                {
                    writer.WriteStringCS(data.Fqr, TAG_FQR);
                }
                // Write matching date and time
                if (data.StartDate != null)
                {
                    // Each bound is optional and written only when set; the increasing tag order,
                    // 2 to 5, lets Decode detect each one with a peek.
                    writer.WriteDateCS(data.StartDate.Value, TAG_START_DATE);
                }
                if (data.StartTime != null)
                {
                    writer.WriteTimeCS(data.StartTime.Value, TAG_START_TIME);
                }
                if (data.EndDate != null)
                {
                    writer.WriteDateCS(data.EndDate.Value, TAG_END_DATE);
                }
                if (data.EndTime != null)
                {
                    writer.WriteTimeCS(data.EndTime.Value, TAG_END_TIME);
                }
            }

            public override TLMRequestMessage Decode(BACnet.BACnetReader reader)
            {
                string userId;
                long role;
                // Audit defaults to true when the tag is absent, matching the default AUDIT value.
                var audit = AUDIT;
                userId = reader.ReadStringCS(TAG_USER_ID);
                role = reader.ReadEnumCS(TAG_ROLE);
                if (reader.PeekAtTagNumberCS() == TAG_AUDIT)
                {
                    audit = reader.ReadBooleanCS(TAG_AUDIT);
                }
                BACnet.ObjectIdentifier? objectId = null;
                string fqr = null;
                // The peek for tag 0 happens after the user id and role have already used tags 0
                // and 1, so this 0 is the object id; anything else is read as the FQR string under
                // tag 1.
                if (reader.PeekAtTagNumberCS() == TAG_OBJECT_ID)
                {
                    objectId = reader.ReadObjectIdentifierCS(TAG_OBJECT_ID);
                }
                else
                {
                    fqr = reader.ReadStringCS(TAG_FQR);
                }
                BACnet.BACnetDate? startDate = null;
                BACnet.BACnetTime? startTime = null;
                BACnet.BACnetDate? endDate = null;
                BACnet.BACnetTime? endTime = null;
                // The optional fields must be checked in the same order they were written; each
                // peek skips a missing field without consuming input.
                if (reader.PeekAtTagNumberCS() == TAG_START_DATE)
                {
                    startDate = reader.ReadDateCS(TAG_START_DATE);
                }
                if (reader.PeekAtTagNumberCS() == TAG_START_TIME)
                {
                    startTime = reader.ReadTimeCS(TAG_START_TIME);
                }
                if (reader.PeekAtTagNumberCS() == TAG_END_DATE)
                {
                    endDate = reader.ReadDateCS(TAG_END_DATE);
                }
                if (reader.PeekAtTagNumberCS() == TAG_END_TIME)
                {
                    endTime = reader.ReadTimeCS(TAG_END_TIME);
                }
                return new TLMRequestMessage(userId, role, audit, objectId, fqr, startDate, startTime, endDate, endTime);
            }
        }
        #endregion Sub_Classes
    }
}
