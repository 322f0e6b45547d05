using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.TimeSeriesData
{
    /// <summary>
    /// Represents a single attribute and options upon which to register.
    /// Optionally allows for setting the minimum amount of time a single
    /// update must contain as well as the maximum amount of time to wait
    /// before delivering the update.
    /// </summary>
    public partial class TimeSeriesRegisterAttribute : IEquatable<TimeSeriesRegisterAttribute>, IBACnetEncodable<TimeSeriesRegisterAttribute>
    {
        /// <summary>
        /// When start and end are set they are both set, they are stored in UTC, and start is not
        /// after end.
        /// </summary>
        private readonly ClassAttr attribute;
        private readonly uint? minCovTime;
        private readonly uint? maxDeliverydelay;
        private readonly DateTime? start;
        private readonly DateTime? end;

        /// <summary>
        /// Constructs a new TimeSeriesRegisterAttribute.
        /// 
        /// May throw ArgumentNullException if startTime is specified 
        /// but endTime is not, and vice versa.
        /// </summary>
        /// <param name="attribute">The attribute to register for.</param>
        /// <param name="minCovTime">The optional minimum amount of time that an update should represent.</param>
        /// <param name="maxDeliverydelay">The optional maximum amount of time to wait before delivering a minimal update.</param>
        /// <param name="startTime">The optional start time to retrieve historical updates for within the COV.</param>
        /// <param name="endTime">The optional end time to retrieve historical updates for within the COV.</param>
        public TimeSeriesRegisterAttribute(ClassAttr attribute, uint? minCovTime = null, uint? maxDeliverydelay = null, DateTime? startTime = null, DateTime? endTime = null)
        {
            // The historical range is all or nothing. Either bound alone throws, naming the
            // missing parameter.
            if (startTime.HasValue && !endTime.HasValue)
            {
                throw new ArgumentNullException("endTime", "endTime must have a value if startTime does");
            }

            if (endTime.HasValue && !startTime.HasValue)
            {
                throw new ArgumentNullException("startTime", "startTime must have a value if endTime does");
            }

            // Only start later than end is rejected. Equal bounds describe a zero-length range and
            // are accepted.
            if (startTime.HasValue && startTime.Value > endTime.Value)
            {
                throw new ArgumentOutOfRangeException("endTime", "endTime must be after startTime");
            }

            this.attribute = attribute;
            this.minCovTime = minCovTime;
            this.maxDeliverydelay = maxDeliverydelay;
            start = startTime;
            end = endTime;

            // DateTime.ToUniversalTime treats both Local and Unspecified values as local time. For
            // example, an Unspecified 12:00 on a UTC+2 machine is stored as 10:00 UTC. Values
            // decoded below are built as Utc and so pass through unchanged.
            if (start.HasValue && start.Value.Kind != DateTimeKind.Utc)
            {
                start = start.Value.ToUniversalTime();
            }

            if (end.HasValue && end.Value.Kind != DateTimeKind.Utc)
            {
                end = end.Value.ToUniversalTime();
            }
        }

        /// <summary>
        /// Returns the attribute which will be registered for.
        /// </summary>
        public ClassAttr Attribute => attribute;

        /// <summary>
        /// Returns the minimum amount of time an update should represent a 
        /// value. Not specifying this value may result in multiple 
        /// updates being received for a single attribute as rapidly
        /// as they are changed.
        /// </summary>
        public uint? MinCovTime => minCovTime;

        /// <summary>
        /// Returns the maximum amount of time to wait before an update 
        /// specifying this attribute is sent.
        /// </summary>
        public uint? MaxDeliverydelay => maxDeliverydelay;

        /// <summary>
        /// Returns the start date to request historical data for.
        /// </summary>
        public DateTime? HistoricalStartDate => start;

        /// <summary>
        /// Returns the end date to request historical data for.
        /// </summary>
        public DateTime? HistoricalEndDate => end;

        /// <summary>
        /// Returns an encoder for the data type.
        /// </summary>
        /// <returns>The IBACnetEncoder used to encode this type.</returns>
        public IBACnetEncoder<TimeSeriesRegisterAttribute> GetEncoder()
        {
            return Encoder.Instance;
        }

        /// <summary>
        /// Encodes this object to a byte array.
        /// </summary>
        /// <returns>The byte array representing the encoded object.</returns>
        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        /// <summary>
        /// Encodes this object into a BACnetWriter. This method is used
        /// to compose encodable types together.
        /// </summary>
        /// <param name="writer">The BACnetWriter used to push data into the byte array.</param>
        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        /// <summary>
        /// Decodes this type from a BACnet message.
        /// </summary>
        /// <param name="reader">The decoding reader need to parse the message.</param>
        /// <returns>The object decoded from the reader.</returns>
        public static TimeSeriesRegisterAttribute Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        /// <summary>
        /// Decodes this type from a BACnet message stored in a byte array.
        /// </summary>
        /// <param name="payload">The byte array containing BACnet encoded data.</param>
        /// <returns>The object decoded from the byte array.</returns>
        public static TimeSeriesRegisterAttribute Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj">The object to compare with the current object. </param>
        /// <returns>
        /// true if the specified object  is equal to the current object; otherwise, false.
        /// </returns>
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

            return obj.GetType() == GetType() && Equals((TimeSeriesRegisterAttribute)obj);
        }

        /// <summary>
        /// Encodes and decodes TimeSeriesRegisterAttribute for BACnet.
        /// </summary>
        [BACnetEncoder(Version = 2)]
        public class Encoder : BACnetEncoder<TimeSeriesRegisterAttribute>
        {
            /// <summary>
            /// These context tag numbers are the wire format and must match on both ends. Tag 1
            /// also has to stay equal to TimeSeriesRegisterObject's TagAttribute, because that
            /// decoder peeks for tag 1 to find where the next attribute starts.
            /// </summary>
            private const int TagAttribute = 1;
            private const int TagMinCov = 2;
            private const int TagMaxDeliveryTime = 3;
            private const int TagHistoricalDataRange = 4;

            /// <summary>
            /// The singleton instance of the BACnetEncoder.
            /// </summary>
            public static readonly Encoder Instance = new Encoder();

            /// <summary>
            /// Encodes an object as a sequence of bytes into a BACnetWriter.
            /// </summary>
            /// <param name="data">The object to be encoded.</param>
            /// <param name="writer">The BACnetWriter to receive the encoded bytes.</param>
            public override void Encode(TimeSeriesRegisterAttribute data, BACnetWriter writer)
            {
                // The attribute is always written first and is never optional. Every encoded
                // attribute therefore opens with context tag 1.
                writer.WriteEnumCS(data.attribute, TagAttribute);
                // Optional fields are simply left out when null rather than written as a
                // placeholder. The decoder tells presence apart by peeking at the next tag.
                if (data.minCovTime.HasValue)
                {
                    writer.WriteUnsignedCS(data.minCovTime.Value, TagMinCov);
                }

                if (data.maxDeliverydelay.HasValue)
                {
                    writer.WriteUnsignedCS(data.maxDeliverydelay.Value, TagMaxDeliveryTime);
                }

                // The constructor guarantees both bounds or neither, so this writes a complete
                // range or nothing.
                if (data.start.HasValue && data.end.HasValue)
                {
                    // Inside the opening and closing tag 4 are four application-tagged values:
                    // start date, start time, end date, end time. The decoder reads them back in
                    // exactly this order.
                    writer.WriteOpenCS(TagHistoricalDataRange);
                    writer.WriteDateAP(new BACnetDate(data.start.Value));
                    writer.WriteTimeAP(new BACnetTime(data.start.Value));
                    writer.WriteDateAP(new BACnetDate(data.end.Value));
                    writer.WriteTimeAP(new BACnetTime(data.end.Value));
                    writer.WriteCloseCS(TagHistoricalDataRange);
                }
            }

            /// <summary>
            /// Decodes an object from a sequence of bytes contained in a BACnetReader
            /// </summary>
            /// <param name="reader">The BACnetReader containing the encoded bytes to be decoded.</param>
            /// <returns>The decoded object</returns>
            public override TimeSeriesRegisterAttribute Decode(BACnetReader reader)
            {
                uint? minCov = null;
                uint? maxDeliveryTime = null;
                DateTime? start = null;
                DateTime? end = null;

                // The enum value is narrowed to ushort before it is cast to ClassAttr.
                var attribute = (ushort)reader.ReadEnumCS(TagAttribute);

                // Optional fields are only recognised in encoder order (2, then 3, then 4). A tag
                // that appears out of order is not consumed here and is left in the reader.
                if (reader.PeekAtTagNumberCS() == TagMinCov)
                {
                    minCov = reader.ReadUnsignedCS(TagMinCov);
                }

                if (reader.PeekAtTagNumberCS() == TagMaxDeliveryTime)
                {
                    maxDeliveryTime = reader.ReadUnsignedCS(TagMaxDeliveryTime);
                }

                if (reader.PeekForOpenCS(TagHistoricalDataRange))
                {
                    reader.ReadOpenTag(TagHistoricalDataRange);
                    var startDate = reader.ReadDateAP();
                    var startTime = reader.ReadTimeAP();
                    var endDate = reader.ReadDateAP();
                    var endTime = reader.ReadTimeAP();
                    reader.ReadCloseTag(TagHistoricalDataRange);

                    // Only hour, minute and second are read back, so sub-second precision is lost
                    // on a round trip. For example, 10:15:30.750 UTC decodes as 10:15:30 UTC.
                    start = new DateTime(startDate.ActualYear, (int)startDate.Month, (int)startDate.DayOfMonth, (int)startTime.Hour, (int)startTime.Minute, (int)startTime.Second, DateTimeKind.Utc);
                    end = new DateTime(endDate.ActualYear, (int)endDate.Month, (int)endDate.DayOfMonth, (int)endTime.Hour, (int)endTime.Minute, (int)endTime.Second, DateTimeKind.Utc);
                }

                // Decoded values pass through the constructor checks. A received range with start
                // after end therefore throws ArgumentOutOfRangeException during decode.
                return new TimeSeriesRegisterAttribute((ClassAttr)attribute, minCov, maxDeliveryTime, start, end);
            }
        }
    }
}
