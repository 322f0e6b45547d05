/*
 * Represents a whole trend log reply: the requested reference string, a time zone id, a list of
 * reference FQR objects and a list of TLMReplyLogObject entries, with BACnet encoding and
 * decoding. The private Encoder writes the string and time zone as application-tagged values, then
 * each list inside its own opening and closing context tag. Decode reads the fields back in that
 * same order, but first turns a leading context tag 0 into a BACnetException carrying the error
 * value. The four-argument constructor rejects a null string or list with TLMRuntimeException, so
 * each reply it decodes has both lists set.
 */
using System;
using BACnet = SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.TrendLog
{
    #region Class Doc
    /// <summary>
    /// This class returns both the FQR and the reference FQR and log lists
    /// of a trend log reply.
    /// </summary>
    /// \ingroup TLMClasses
    #endregion
    public class TLMReplyMessage 
        : IEquatable<TLMReplyMessage>, BACnet.IBACnetEncodable<TLMReplyMessage>
    {
        #region Attributes
        /// <summary>
        /// This attribute holds the referenced Fqr.
        /// </summary>
        /// \ingroup TLMAttributes
        public string Fqr { get; }

        /// <summary>
        /// This attribute holds a encodable list of TrendLog Replies.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetEncodableList<TLMReplyLogObject> LogList { get; }

        /// <summary>
        /// This attribute holds a encodable list of TrendLog Replies.
        /// </summary>
        /// \ingroup TLMAttributes
        public BACnet.BACnetEncodableList <TLMReplyFQRObject> ReferenceFQRList { get; }

        /// <summary>
        /// This attribute holds the time zone id.
        /// </summary>
        /// \ingroup TLMAttributes
        public uint TimeZoneId { get; }
        #endregion

        #region Class Data
        /// <summary>
        /// Error message to be displayed when the value of this object is
        /// found to be null.
        /// </summary>
        private const string NULL_REPLY_OBJECT_VALUES = "Null Reply Object Values";
        /// <summary>
        /// ERROR_TAG and FQR_LIST_TAG share number 0; they are told apart by position, since the
        /// error check runs only before the application-tagged Fqr is read, while the FQR list tag
        /// comes after it.
        /// </summary>
        private const byte ERROR_TAG = 0;
        private const byte FQR_LIST_TAG = 0;
        private const byte LOG_LIST_TAG = 1;
        /// <summary>
        /// Created in both constructors and handed out by GetEncoder.
        /// </summary>
        private readonly Encoder encoder;
        #endregion

        #region Public Methods
        #region Constructors/Operators
        /// <exception cref="TLMRuntimeException">Occurs when the TLMReplyMessage values cannot be set.</exception>  
        public TLMReplyMessage(string fqr,
                               uint timeZoneId, 
                               BACnet.BACnetEncodableList<TLMReplyFQRObject> fqrList,
                               BACnet.BACnetEncodableList<TLMReplyLogObject> logList)
        {
            // Guards the string and both lists, which Encode later writes; timeZoneId is a value
            // type and needs no check.
            if (fqr == null || fqrList == null || logList == null) 
            {
                throw new TLMRuntimeException(NULL_REPLY_OBJECT_VALUES);
            }
            Fqr = fqr;
            TimeZoneId = timeZoneId;
            ReferenceFQRList = fqrList;
            LogList = logList;
            encoder = new Encoder();
        }

        /// <summary>
        /// Leaves Fqr and both lists null without the checks of the other constructor; Equals and
        /// GetHashCode still handle these nulls.
        /// </summary>
        public TLMReplyMessage()
        {
            encoder = new Encoder();
        }
        #endregion Constructors/Operators

        #region Encoder/Decoders
        /// <summary>
        /// Serializes into a new writer and returns the bytes; the overload below appends to a
        /// caller's writer instead.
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
        /// Static, so a reply can be decoded without an existing instance; each call uses its own
        /// Encoder.
        /// </summary>
        public static TLMReplyMessage Decode(byte[] encodedPayload)
        {
            return new Encoder().Decode(encodedPayload);
        }

        public static TLMReplyMessage Decode(BACnet.BACnetReader reader)
        {
            return new Encoder().Decode(reader);
        }
        #endregion Encoders/Decoders

        public override bool Equals(object obj)
        {
            return Compare(obj);
        }

        public override int GetHashCode()
        {
            int result = 1;
            // Same 31-based combination as the other TLM types; a null Fqr or list adds 0, and
            // TimeZoneId always adds its own hash.
            result = 31 * result + ((Fqr == null) ? 0 : Fqr.GetHashCode());
            result = 31 * result + ((LogList == null) ? 0 : LogList.GetHashCode());
            result = 31 * result + ((ReferenceFQRList == null) ? 0 : ReferenceFQRList.GetHashCode());
            result = 31 * result + TimeZoneId.GetHashCode();
            return result;
        }

        public bool Equals(TLMReplyMessage other)
        {
            return Compare(other);
        }

        public BACnet.IBACnetEncoder<TLMReplyMessage> GetEncoder()
        {
            return encoder;
        }
        #endregion Public Methods

        #region Private Methods
        private bool Compare(object obj)
        {
            if (obj is null) return false;
            // Reference equality shortcut, as == is not overloaded in this class.
            if (this == obj) return true;
            if (!(obj is TLMReplyMessage)) return false;
            TLMReplyMessage other = (TLMReplyMessage)obj;
            if (Fqr == null)
            {
                if (other.Fqr != null) return false;
            }
            else if (!Fqr.Equals(other.Fqr)) return false;
            if (LogList == null)
            {
                if (other.LogList != null) return false;
            }
            else if (!LogList.Equals(other.LogList)) return false;
            if (ReferenceFQRList == null)
            {
                if (other.ReferenceFQRList != null) return false;
            }
            else if (!ReferenceFQRList.Equals(other.ReferenceFQRList)) return false;
            if (!TimeZoneId.Equals(other.TimeZoneId)) return false;
            return true;
        }
        #endregion Private Methods

        #region Sub-Classes
        private sealed class Encoder : BACnet.BACnetEncoder<TLMReplyMessage>
        {
            public override void Encode(TLMReplyMessage data, BACnet.BACnetWriter writer)
            {
                // Field order here must match Decode: Fqr, time zone, FQR list under tag 0, then
                // log list under tag 1.
                writer.WriteStringAP(data.Fqr);
                writer.WriteEnumAP(data.TimeZoneId);
                writer.WriteOpenCS(FQR_LIST_TAG);
                data.ReferenceFQRList.Encode(writer);
                writer.WriteCloseCS(FQR_LIST_TAG);
                writer.WriteOpenCS(LOG_LIST_TAG);
                data.LogList.Encode(writer);
                writer.WriteCloseCS(LOG_LIST_TAG);
            }

            public override TLMReplyMessage Decode(BACnet.BACnetReader reader)
            {
                // A context tag 0 at the very start marks an error reply; its unsigned value goes
                // into the exception message, so a value of 5 yields "ReplyError:5", and nothing
                // else is read.
                if (reader.PeekAtTagNumberCS() == ERROR_TAG)
                {
                    var replyError = reader.ReadUnsignedCS(ERROR_TAG);
                    throw new BACnet.BACnetException("ReplyError:" + replyError.ToString());
                }
                var fqr = reader.ReadStringAP();
                var timeZoneId = reader.ReadEnumAP();
                // Each list is read between its opening and closing tag, mirroring the tag pairs
                // Encode writes around it.
                reader.ReadOpenTag(FQR_LIST_TAG);
                var fqrList = BACnet.BACnetEncodableList<TLMReplyFQRObject>.Decode(reader);
                reader.ReadCloseTag(FQR_LIST_TAG);
                reader.ReadOpenTag(LOG_LIST_TAG);
                var logList = BACnet.BACnetEncodableList<TLMReplyLogObject>.Decode(reader);
                reader.ReadCloseTag(LOG_LIST_TAG);
                // Goes through the checking constructor, so a decoded reply is rejected with
                // TLMRuntimeException if the string or a list comes back null.
                return new TLMReplyMessage(fqr, timeZoneId, fqrList, logList);
            }
        }
        #endregion Sub-Classes
    }
}
