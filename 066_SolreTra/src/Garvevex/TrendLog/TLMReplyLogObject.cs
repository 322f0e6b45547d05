/*
 * Represents one entry of a trend log reply: a collection date and time plus one of three payloads
 * (a log status bit string, a list of logged data, or a time change value), and converts it to and
 * from BACnet bytes. A private Encoder writes the date and time as application-tagged values
 * followed by a single context-tagged choice. Decoding peeks the next context tag number to decide
 * which of the three to read. Equals and GetHashCode cover all five properties, treating two
 * nulls, or two missing time changes, as equal; TLMReplyMessage carries lists of these objects.
 */
using System;
using BACnet = SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.TrendLog
{
    #region Class Doc
    /// <summary>
    /// This class allows for the association of a LogCollectionDate
    /// and a LogCollectionTime, with a list of LogDataObjects.
    /// </summary>
    /// \ingroup TLMClasses
    #endregion
    public class TLMReplyLogObject 
        : IEquatable<TLMReplyLogObject>, BACnet.IBACnetEncodable<TLMReplyLogObject>
    {
        #region Attributes
        /// <summary>
        /// This attribute holds the date of collection.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetDate LogCollectionDate { get; }

        /// <summary>
        /// This attribute holds the time of collection.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetTime LogCollectionTime { get; }

        /// <summary>
        /// This attribute holds the list of logged data.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetEncodableList<TLMReplyLogDataObject> LogDataList { get; }

        /// <summary>
        /// This attribute holds the log status.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BitString LogStatus { get; }

        /// <summary>
        /// This attribute holds the time change.
        /// </summary>
        /// \ingroup TLMAttributes
        public float? TimeChange { get; }
        #endregion

        #region Class Data
        /// <summary>
        /// Context tag numbers that tell the three payload choices apart; Decode treats 0 as
        /// status, 4 as data list, and anything else as the time change.
        /// </summary>
        private const byte BITSTRING_TAG = 0;
        private const byte LOG_DATA_TAG = 4;
        private const byte TIME_CHANGE_TAG = 3;
        /// <summary>
        /// Instance encoder used by both Encode overloads and returned by GetEncoder; the static
        /// Decode overloads build a fresh Encoder because they have no instance.
        /// </summary>
        private readonly Encoder encoder = new Encoder();
        #endregion

        #region Public Methods
        #region Constructors/Operators
        /// <summary>
        /// Accepts any mix of nulls, but only one payload is encoded: LogStatus wins, then
        /// TimeChange, then LogDataList. The others are dropped on encode, so callers who need a
        /// round trip should set exactly one of the three.
        /// </summary>
        public TLMReplyLogObject(BACnet.BACnetDate collectionDate,
                      BACnet.BACnetTime collectionTime,
                      BACnet.BACnetEncodableList<TLMReplyLogDataObject> logDataList,
                                     BACnet.BitString logStatus,
                                     float? timeChange)
        {
            LogCollectionDate = collectionDate;
            LogCollectionTime = collectionTime;
            LogDataList = logDataList;
            LogStatus = logStatus;
            TimeChange = timeChange;
        }

        /// <summary>
        /// Leaves the date and time at their default values and the list, status and time change
        /// unset.
        /// </summary>
        public TLMReplyLogObject()
        {
            encoder = new Encoder();
        }
        #endregion Constructors/Operators

        #region Encoder/Decoders
        /// <summary>
        /// Serializes into a new writer and returns its bytes; the next overload appends to a
        /// writer the caller owns instead.
        /// </summary>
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

        /// <summary>
        /// Static, so a reply entry can be decoded without an existing instance; each call uses its
        /// own Encoder.
        /// </summary>
        public static TLMReplyLogObject Decode(byte[] encodedPayload)
        {
            return new Encoder().Decode(encodedPayload);
        }

        public static TLMReplyLogObject Decode(BACnet.BACnetReader reader)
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
            // Combines each property with multiplier 31, starting from 1; for example, hashes 5
            // and 7 for date and time give 31*(31*1+5)+7 = 1123 before the next term. Null
            // references and a missing time change add 0, matching the null handling in Compare.
            result = 31 * result + LogCollectionDate.GetHashCode();
            result = 31 * result + LogCollectionTime.GetHashCode();
            result = 31 * result + ((LogDataList == null) ? 0 : LogDataList.GetHashCode());
            result = 31 * result + ((LogStatus == null) ? 0 : LogStatus.GetHashCode());
            result = 31 * result + ((!TimeChange.HasValue) ? 0 : TimeChange.Value.GetHashCode());
            return result;
        }

        public BACnet.IBACnetEncoder<TLMReplyLogObject> GetEncoder()
        {
            return encoder;
        }

        public bool Equals(TLMReplyLogObject other)
        {
            return Compare(other);
        }
        #endregion Public Methods

        #region Private Methods
        private bool Compare(object obj)
        {
            // The == below is reference equality, since this class does not overload it, so the
            // same instance returns true at once.
            if (obj is null) return false;
            if (this == obj) return true;
            if (!(obj is TLMReplyLogObject)) return false;
            TLMReplyLogObject other = (TLMReplyLogObject)obj;
            if (!LogCollectionDate.Equals(other.LogCollectionDate)) return false;
            if (!LogCollectionTime.Equals(other.LogCollectionTime)) return false;
            if (LogDataList == null)
            {
                if (other.LogDataList != null) return false;
            }
            else if (!LogDataList.Equals(other.LogDataList)) return false;
            if (LogStatus == null)
            {
                if (other.LogStatus != null) return false;
            }
            else if (!LogStatus.Equals(other.LogStatus)) return false;
            // After the both-missing case is handled, nullable Equals is true only when both
            // values are present and equal.
            if (!TimeChange.HasValue)
            {
                if (other.TimeChange.HasValue) return false;
            }
            else if (!TimeChange.Equals(other.TimeChange)) return false;
            return true;
        }
        #endregion Private Methods

        #region Sub-Classes
        private sealed class Encoder : BACnet.BACnetEncoder<TLMReplyLogObject>
        {
            public override void Encode(TLMReplyLogObject data, BACnet.BACnetWriter writer)
            {
                // Date and time are always written first with application tags, in the order
                // Decode reads them.
                writer.WriteDateAP(data.LogCollectionDate);
                writer.WriteTimeAP(data.LogCollectionTime);
                // Only one branch runs: a status bit string takes precedence, then the data list
                // when no time change is set, otherwise the time change.
                if (data.LogStatus != null)
                {
                    writer.WriteBitStringCS(data.LogStatus, BITSTRING_TAG);
                }
                else if (!data.TimeChange.HasValue)
                {
                    // The list sits between an opening and a closing context tag 4, which marks
                    // where its variable number of elements ends.
                    writer.WriteOpenCS(LOG_DATA_TAG);
                    data.LogDataList.Encode(writer);
                    writer.WriteCloseCS(LOG_DATA_TAG);
                }
                else
                {
                    writer.WriteRealCS(data.TimeChange.Value, TIME_CHANGE_TAG);
                }
            }

            public override TLMReplyLogObject Decode(BACnet.BACnetReader reader)
            {
                var collectionDate = reader.ReadDateAP();
                var collectionTime = reader.ReadTimeAP();
                // Peeks the next context tag number without consuming it; each branch returns an
                // object with only that payload set and the other two null.
                if (reader.PeekAtTagNumberCS() == BITSTRING_TAG)
                {
                    var logStatus = reader.ReadBitStringCS(BITSTRING_TAG);
                    return new TLMReplyLogObject(collectionDate, collectionTime, null, logStatus, null);
                }
                else if (reader.PeekAtTagNumberCS() == LOG_DATA_TAG)
                {
                    reader.ReadOpenTag(LOG_DATA_TAG);
                    var logDataList = BACnet.BACnetEncodableList<TLMReplyLogDataObject>.Decode(reader);
                    reader.ReadCloseTag(LOG_DATA_TAG);
                    return new TLMReplyLogObject(collectionDate, collectionTime, logDataList, null, null);
                }
                // Any tag other than 0 or 4 falls through to here and is read as the tag-3 time
                // change.
                var timeChange = reader.ReadRealCS(TIME_CHANGE_TAG);
                return new TLMReplyLogObject(collectionDate, collectionTime, null, null, timeChange);
            }
        }
        #endregion Sub-Classes
    }
}
