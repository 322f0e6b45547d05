/*
 * Holds one immutable trend-log record (a BACnet date, a time, a status-flag bit string, an
 * optional extra value and a typed sample value) and converts it to and from BACnet encoding. The
 * private constructor is reached only through the Create factory methods, each of which pairs a
 * TrendSampleTag with one value type. The typed getters and the nested Encoder unbox sampleValue
 * as that type, so the pairing must stay in step with them. The Encoder writes the date, time and
 * flags, then the optional value under context tag 0, then the value under a context tag equal to
 * the sample's tag; Decode reads them back in the same order.
 */
using System;

using SolreTra.Garvevex.BACnet;


namespace SolreTra.Garvevex.Trend
{
    public sealed partial class TrendSample : IEquatable<TrendSample>, IBACnetEncodable<TrendSample>
    {
        /// <summary>
        /// Context tag number for the optional value; Decode looks for an opening tag with this
        /// number before it reads the choice tag.
        /// </summary>
        private const byte TagOptionalValue = 0;
        /// <summary>
        /// Sentinel stored as the value of None samples, so sampleValue is never null for them;
        /// StringValue reports NoneStringValue rather than this object's ToString.
        /// </summary>
        private static readonly object NoneObject = new object();

        private readonly BACnetDate sampleDate;
        private readonly BACnetTime sampleTime;
        private readonly BitString sampleStatusFlags;
        private readonly object sampleValue;
        private readonly BACnetValue optionalValue;
        /// <summary>
        /// Selects both the runtime type held in sampleValue and the context tag number the value
        /// is encoded under.
        /// </summary>
        private readonly TrendSampleTag tag;

        /// <summary>
        /// Bit positions in sampleStatusFlags read by the IsInAlarm to IsOutOfService properties
        /// and used by RawStatusValue.
        /// </summary>
        private const int InAlarmBit = 0;
        private const int InFaultBit = 1;
        private const int OverriddenBit = 2;
        private const int OutOfServiceBit = 3;

        /// <summary>
        /// Private so that a tag can only be paired with the value type its factory method accepts;
        /// the Encoder's casts depend on that pairing.
        /// </summary>
        private TrendSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, TrendSampleTag tag, object sampleValue, BACnetValue optionalValue)
        {
            this.sampleDate = sampleDate;
            this.sampleTime = sampleTime;
            this.sampleStatusFlags = sampleStatusFlags;
            this.tag = tag;
            this.sampleValue = sampleValue;
            this.optionalValue = optionalValue;
        }

        /// <summary>
        /// LogStatus and BitString samples both hold a BitString and differ only in the tag they
        /// encode under.
        /// </summary>
        public static TrendSample CreateLogStatusSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, BitString sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.LogStatus, sampleValue, optionalValue);
        }

        public static TrendSample CreateBooleanSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, bool sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.Boolean, sampleValue, optionalValue);
        }

        public static TrendSample CreateRealSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, float sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.Real, sampleValue, optionalValue);
        }

        public static TrendSample CreateEnumSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, ushort sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.Enumerated, sampleValue, optionalValue);
        }

        public static TrendSample CreateUnsignedSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, uint sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.Unsigned, sampleValue, optionalValue);
        }

        public static TrendSample CreateSignedSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, int sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.Signed, sampleValue, optionalValue);
        }

        public static TrendSample CreateBitStringSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, BitString sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.BitString, sampleValue, optionalValue);
        }

        /// <summary>
        /// No value parameter: the shared NoneObject sentinel fills the value slot.
        /// </summary>
        public static TrendSample CreateNoneSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.None, NoneObject, optionalValue);
        }

        /// <summary>
        /// The ushort is written and read by ErrorEncoder inside an opening and closing tag pair,
        /// not as a plain primitive.
        /// </summary>
        public static TrendSample CreateErrorSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, ushort sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.Error, sampleValue, optionalValue);
        }

        /// <summary>
        /// Holds a float like a Real sample but is encoded under the TimeChange tag.
        /// </summary>
        public static TrendSample CreateTimeChangeSample(BACnetDate sampleDate, BACnetTime sampleTime, BitString sampleStatusFlags, float sampleValue, BACnetValue optionalValue)
        {
            return new TrendSample(sampleDate, sampleTime, sampleStatusFlags, TrendSampleTag.TimeChange, sampleValue, optionalValue);
        }

        public bool IsNone
        {
            get { return tag == TrendSampleTag.None; }
        }

        public bool IsBoolean
        {
            get { return tag == TrendSampleTag.Boolean; }
        }

        /// <summary>
        /// True for every tag whose value Convert.ToSingle accepts, including Error (a ushort) and
        /// TimeChange; false for Boolean, BitString, LogStatus and None.
        /// </summary>
        public bool IsFloat
        {
            get
            {
                switch (tag)
                {
                    case TrendSampleTag.Real:
                    case TrendSampleTag.Enumerated:
                    case TrendSampleTag.Unsigned:
                    case TrendSampleTag.Signed:
                    case TrendSampleTag.Error:
                    case TrendSampleTag.TimeChange:
                        return true;
                    default:
                        return false;
                }
            }
        }

        /// <summary>
        /// Boolean counts as integral, so GetIntValue on a Boolean sample returns 1 for true and 0
        /// for false.
        /// </summary>
        public bool IsIntegral
        {
            get
            {
                switch (tag)
                {
                    case TrendSampleTag.Boolean:
                    case TrendSampleTag.Enumerated:
                    case TrendSampleTag.Unsigned:
                    case TrendSampleTag.Signed:
                        return true;
                    default:
                        return false;
                }
            }
        }

        /// <summary>
        /// Covers both tags that hold a BitString, so GetBitStringValue can cast either one.
        /// </summary>
        public bool IsBitString
        {
            get
            {
                return tag == TrendSampleTag.BitString || tag == TrendSampleTag.LogStatus;
            }
        }

        public bool TryGetDateTime(out DateTime dateTime)
        {
            return BACnetDateTime.TryConvertToDateTime(sampleDate, sampleTime, out dateTime);
        }

        public BACnetDate Date
        {
            get { return sampleDate; }
        }

        public BACnetTime Time
        {
            get { return sampleTime; }
        }

        public BitString StatusFlags
        {
            get { return sampleStatusFlags; }
        }

        /// <summary>
        /// Packs the four status flags into the high nibble of a byte, with alarm as the most
        /// significant bit.
        /// </summary>
        public byte RawStatusValue
        {
            get
            {
                // For a flag string of exactly four bits, the first byte of GetBytes is returned
                // as it stands.
                if (sampleStatusFlags.Length == 4)
                {
                    return sampleStatusFlags.GetBytes()[0];
                }

                // For any other length the byte is rebuilt flag by flag; for example, in alarm and
                // overridden gives 0x80 + 0x20 = 0xA0, and the low nibble stays zero.
                return (byte)((IsInAlarm ? 0x80 : 0) + (IsInFault ? 0x40 : 0) + (IsOverridden ? 0x20 : 0) + (IsOutOfService ? 0x10 : 0));
            }
        }

        public bool IsInAlarm { get { return sampleStatusFlags[InAlarmBit]; } }
        public bool IsInFault { get { return sampleStatusFlags[InFaultBit]; } }
        public bool IsOverridden { get { return sampleStatusFlags[OverriddenBit]; } }
        public bool IsOutOfService { get { return sampleStatusFlags[OutOfServiceBit]; } }
        /// <summary>
        /// Derived only from the fault bit; alarm, override and out-of-service do not affect it.
        /// </summary>
        public bool IsReliable { get { return !IsInFault; } }

        public object Value
        {
            get { return sampleValue; }
        }

        /// <summary>
        /// Only a Boolean-tagged sample passes; every other tag throws InvalidCastException,
        /// including integral tags whose value could be converted.
        /// </summary>
        public bool GetBooleanValue()
        {
            if (this.tag == TrendSampleTag.Boolean)
            {
                return (bool)sampleValue;
            }

            throw new InvalidCastException();
        }

        /// <summary>
        /// Convert.ToSingle widens the stored ushort, uint or int; for example, an Enumerated
        /// sample holding 7 returns 7.0f.
        /// </summary>
        public float GetFloatValue()
        {
            if (this.IsFloat)
            {
                return (float)Convert.ToSingle(sampleValue);
            }
            throw new InvalidCastException("unsupported cast requested");
        }

        /// <summary>
        /// Convert.ToInt32 throws OverflowException for an Unsigned value above int.MaxValue, such
        /// as 3000000000. Real samples are rejected even when their value is whole.
        /// </summary>
        public int GetIntValue()
        {
            if (this.IsIntegral)
            {
                return Convert.ToInt32(sampleValue);
            }
            throw new InvalidCastException("unsupported cast requested");
        }

        /// <summary>
        /// Returns the stored BitString instance itself, not a copy made here.
        /// </summary>
        public BitString GetBitStringValue()
        {
            if (this.IsBitString)
            {
                return (BitString)sampleValue;
            }
            throw new InvalidCastException("sample value is not a BitString");
        }

        public const string NoneStringValue = "None";

        /// <summary>
        /// Uses the boxed value's ToString for all tags other than None, so the text of a Real
        /// value depends on the current culture.
        /// </summary>
        public string StringValue
        {
            get
            {
                if (this.tag == TrendSampleTag.None)
                {
                    return NoneStringValue;
                }

                return this.sampleValue.ToString();
            }
        }

        public TrendSampleTag SampleType
        {
            get { return tag; }
        }

        /// <summary>
        /// Returns a new Encoder on each call, whereas the Encode and Decode methods below use the
        /// shared Instance.
        /// </summary>
        public IBACnetEncoder<TrendSample> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Both overloads delegate to Encoder.Instance, so the layout is defined only in the nested
        /// Encoder.
        /// </summary>
        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        public static TrendSample Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        public static TrendSample Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        // Will return false if other is null or if other is not a TrendSample.
        //
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (object.ReferenceEquals(this, obj))
            {
                return true;
            }

            // An exact type comparison; since the class is sealed, it accepts the same objects an
            // is-check would, and then defers to the typed Equals overload.
            if (obj.GetType() != typeof(TrendSample))
            {
                return false;
            }

            return this.Equals((TrendSample)obj);
        }

        /// <summary>
        /// Stateless, so the single static Instance can serve every encode and decode.
        /// </summary>
        public sealed class Encoder : BACnetEncoder<TrendSample>
        {
            public static readonly Encoder Instance = new Encoder();
            public override void Encode(TrendSample data, BACnetWriter writer)
            {
                writer.WriteDateAP(data.sampleDate);
                writer.WriteTimeAP(data.sampleTime);
                writer.WriteBitStringAP(data.sampleStatusFlags);

                // The optional value is written only when present, and always before the sample
                // choice, matching the peek in Decode.
                if (data.optionalValue != null)
                {
                    writer.WriteAnyCS(data.optionalValue, TagOptionalValue);
                }

                // Each cast unboxes the value as the exact type its factory method stored; a tag
                // paired with another type would throw InvalidCastException here. An unlisted tag
                // writes nothing for the value.
                switch (data.tag)
                {
                    case TrendSampleTag.LogStatus:
                        writer.WriteBitStringCS((BitString)data.sampleValue, (byte)data.tag);
                        break;
                    case TrendSampleTag.Boolean:
                        writer.WriteBooleanCS((bool)data.sampleValue, (byte)data.tag);
                        break;
                    case TrendSampleTag.Real:
                        writer.WriteRealCS((float)data.sampleValue, (byte)data.tag);
                        break;
                    case TrendSampleTag.Enumerated:
                        writer.WriteEnumCS((ushort)data.sampleValue, (byte)data.tag);
                        break;
                    case TrendSampleTag.Unsigned:
                        writer.WriteUnsignedCS((uint)data.sampleValue, (byte)data.tag);
                        break;
                    case TrendSampleTag.Signed:
                        writer.WriteSignedCS((int)data.sampleValue, (byte)data.tag);
                        break;
                    case TrendSampleTag.BitString:
                        writer.WriteBitStringCS((BitString)data.sampleValue, (byte)data.tag);
                        break;
                    case TrendSampleTag.None:
                        writer.WriteNullCS((byte)data.tag);
                        break;
                    case TrendSampleTag.Error:
                        // Error is the only constructed choice: ErrorEncoder's output is enclosed
                        // in an opening and closing tag with the Error tag number.
                        writer.WriteOpenCS((byte)data.tag);
                        ErrorEncoder.Instance.Encode((ushort)data.sampleValue, writer);
                        writer.WriteCloseCS((byte)data.tag);
                        break;
                    case TrendSampleTag.TimeChange:
                        writer.WriteRealCS((float)data.sampleValue, (byte)data.tag);
                        break;
                }
            }

            public override TrendSample Decode(BACnetReader reader)
            {
                BACnetDate sampleDate = reader.ReadDateAP();
                BACnetTime sampleTime = reader.ReadTimeAP();
                BitString sampleStatusFlags = reader.ReadBitStringAP();
                BACnetValue optionalValue = null;
                // Checks for opening tag 0 without consuming anything, so a record with no
                // optional value goes straight to the choice tag.
                if (reader.PeekForOpenCS(TagOptionalValue))
                {
                    optionalValue = reader.ReadAnyCS(TagOptionalValue);
                }
                // Only peeks at the tag number; each case's reader call then consumes that tag
                // together with its content.
                byte tagNumber = reader.PeekAtTagNumberCS();
                switch ((TrendSampleTag)tagNumber)
                {
                    case TrendSampleTag.LogStatus:
                        return TrendSample.CreateLogStatusSample(sampleDate, sampleTime, sampleStatusFlags, reader.ReadBitStringCS(tagNumber), optionalValue);

                    case TrendSampleTag.Boolean:
                        return TrendSample.CreateBooleanSample(sampleDate, sampleTime, sampleStatusFlags, reader.ReadBooleanCS(tagNumber), optionalValue);

                    case TrendSampleTag.Real:
                        return TrendSample.CreateRealSample(sampleDate, sampleTime, sampleStatusFlags, reader.ReadRealCS(tagNumber), optionalValue);

                    case TrendSampleTag.Enumerated:
                        return TrendSample.CreateEnumSample(sampleDate, sampleTime, sampleStatusFlags, reader.ReadEnum16CS(tagNumber), optionalValue);

                    case TrendSampleTag.Unsigned:
                        return TrendSample.CreateUnsignedSample(sampleDate, sampleTime, sampleStatusFlags, reader.ReadUnsignedCS(tagNumber), optionalValue);

                    case TrendSampleTag.Signed:
                        return TrendSample.CreateSignedSample(sampleDate, sampleTime, sampleStatusFlags, reader.ReadSignedCS(tagNumber), optionalValue);

                    case TrendSampleTag.BitString:
                        return TrendSample.CreateBitStringSample(sampleDate, sampleTime, sampleStatusFlags, reader.ReadBitStringCS(tagNumber), optionalValue);

                    case TrendSampleTag.None:
                        // Consumes the null element so that the reader stands past this record.
                        reader.ReadNullCS(tagNumber);
                        return TrendSample.CreateNoneSample(sampleDate, sampleTime, sampleStatusFlags, optionalValue);

                    // Mirrors the encoder: the opening tag, the ErrorEncoder content and the
                    // closing tag are read in that order.
                    case TrendSampleTag.Error:
                        reader.ReadOpenTag(tagNumber);
                        ushort value = ErrorEncoder.Instance.Decode(reader);
                        reader.ReadCloseTag(tagNumber);
                        return TrendSample.CreateErrorSample(sampleDate, sampleTime, sampleStatusFlags, value, optionalValue);

                    case TrendSampleTag.TimeChange:
                        return TrendSample.CreateTimeChangeSample(sampleDate, sampleTime, sampleStatusFlags, reader.ReadRealCS(tagNumber), optionalValue);

                    // Any tag number with no case, including one that is not a TrendSampleTag
                    // member, ends decoding with a BACnetException.
                    default:
                        throw new BACnetException("Unexpected tag in TrendSample");
                }
            }
        }
    }
}
