/*
 * Represents one time-series sample: a timestamp, a BACnet value, and reliability, gap and deleted
 * flags, with value equality and BACnet encoding. The nested Encoder writes one of two forms. A
 * full sample is timestamp tag 7, the application-tagged value, reliable tag 8 and gap tag 9. A
 * deleted or missing sample is only context tag 6. Decode tells the two forms apart by the next
 * tag number, and the instance encode and decode members delegate to Encoder.Instance.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.TimeSeriesData
{
	public class TimeSeriesUpdateValue : IEquatable<TimeSeriesUpdateValue>, IBACnetEncodable<TimeSeriesUpdateValue>
	{
        private readonly uint timeStamp;
        private readonly BACnetValue value;
        private readonly bool reliable;
        private readonly bool gapInData;
        private readonly bool deleteOrNotExist;

	    public TimeSeriesUpdateValue(uint timeStamp, BACnetValue value, bool reliable, bool gapInData, bool deleteOrNotExist)
	    {
	        this.timeStamp = timeStamp;
	        this.value = value;
	        this.reliable = reliable;
	        this.gapInData = gapInData;
	        this.deleteOrNotExist = deleteOrNotExist;
	    }

	    public uint TimeStamp
	    {
	        get { return timeStamp; }
	    }

	    public BACnetValue Value
	    {
	        get { return value; }
	    }

	    public bool Reliable
	    {
	        get { return reliable; }
	    }

	    public bool GapInData
	    {
	        get { return gapInData; }
	    }

	    public bool DeleteOrNotExist
	    {
	        get { return deleteOrNotExist; }
	    }

		#region IBACnetEncodable<TimeSeriesUpdateValue> Members

		public IBACnetEncoder<TimeSeriesUpdateValue> GetEncoder()
	    {
	        return Encoder.Instance;
		}

		public byte[] Encode()
	    {
	        return Encoder.Instance.Encode(this);
		}

		public void Encode(BACnetWriter writer)
	    {
	        Encoder.Instance.Encode(this, writer);
		}

	    public static TimeSeriesUpdateValue Decode(BACnetReader reader)
	    {
	        return Encoder.Instance.Decode(reader);
	    }

	    public static TimeSeriesUpdateValue Decode(byte[] payload)
	    {
	        return Encoder.Instance.Decode(payload);
	    }

	    #endregion

        #region IEquatable<TimeSeriesUpdateValue> Members

        public bool Equals(TimeSeriesUpdateValue other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // Compares the flags and timestamp first and the BACnet value last; a null value
            // equals only another null value.
            return deleteOrNotExist == other.deleteOrNotExist && gapInData == other.gapInData && reliable == other.reliable && timeStamp == other.timeStamp && (value != null ? value.Equals(other.value) : other.value == null);
        }

        #endregion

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

            // Requires the exact runtime type, so an instance of a subclass never equals a base
            // instance.
            return obj.GetType() == GetType() && Equals((TimeSeriesUpdateValue)obj);
	    }

	    public override int GetHashCode()
	    {
	        // Unchecked lets the repeated multiply by 397 wrap on overflow instead of throwing. It
	        // folds in all five fields that Equals compares, and a null value contributes 0.
	        unchecked
	        {
	            int hashCode = timeStamp.GetHashCode();
	            hashCode = (hashCode*397) ^ (value != null ? value.GetHashCode() : 0);
	            hashCode = (hashCode*397) ^ reliable.GetHashCode();
	            hashCode = (hashCode*397) ^ gapInData.GetHashCode();
	            hashCode = (hashCode*397) ^ deleteOrNotExist.GetHashCode();
	            return hashCode;
	        }
	    }

	    public class Encoder : BACnetEncoder<TimeSeriesUpdateValue>
		{
		    public static readonly Encoder Instance = new Encoder();

			/// <summary>
			/// The tag numbers do not follow field order: 6 marks the deleted form, and 7, 8 and 9
			/// are used in the full form.
			/// </summary>
			private const int TagTimeStamp = 7;
			private const int TagReliable = 8;
	        private const int TagGap = 9;
	        private const int TagNotExist = 6;

			public override void Encode(TimeSeriesUpdateValue data, BACnetWriter writer)
			{
                // A deleted sample writes only tag 6 with true, so its timestamp, value and flags
                // are not transmitted.
                if (!data.deleteOrNotExist)
                {
                    writer.WriteUnsignedCS(data.timeStamp, TagTimeStamp);
                    writer.WriteAnyAP(data.value);
                    writer.WriteBooleanCS(data.reliable, TagReliable);
                    writer.WriteBooleanCS(data.gapInData, TagGap);
                }
                else
                {
                    writer.WriteBooleanCS(data.deleteOrNotExist, TagNotExist);
                }
			}

			public override TimeSeriesUpdateValue Decode(BACnetReader reader)
		    {
                // A next tag of 6 selects the deleted form: timestamp 0, a null value, and false
                // reliable and gap flags, with the delete flag read from the stream. For example,
                // a deleted sample encoded with timestamp 500 decodes with timestamp 0.
                if (reader.PeekAtTagNumberCS() == TagNotExist)
                {
                    return new TimeSeriesUpdateValue(0U, null, false, false, reader.ReadBooleanCS(TagNotExist));
                }
                else
                {
                    uint timeStamp = reader.ReadUnsignedCS(TagTimeStamp);
                    BACnetValue value = reader.ReadAnyAP();
                    // The reliable and gap tags are optional on input: a missing tag 8 leaves
                    // reliable true, and a missing tag 9 leaves gap false, although Encode always
                    // writes both.
                    bool reliable = true;
                    if (reader.PeekAtTagNumberCS() == TagReliable)
                    {
                        reliable = reader.ReadBooleanCS(TagReliable);
                    }
                    bool gap = false;
                    if (reader.PeekAtTagNumberCS() == TagGap)
                    {
                        gap = reader.ReadBooleanCS(TagGap);
                    }
                    // The full form always decodes with the delete flag false, since only the tag
                    // 6 form carries that flag.
                    return new TimeSeriesUpdateValue(timeStamp, value, reliable, gap, false);
                }
		    }
		}
	}
}
