/*
 * Holds one attribute reading, either a value with priority, reliability, data type and optional
 * display data or an error status, and converts it to and from a BACnet context-tagged encoding.
 * The public constructors, Decode, FromValueData, FromErrorData and both CopyAndUpdate methods all
 * go through the private all-fields constructor. That constructor forces Status.Normal whenever a
 * value is present, and only CopyAndUpdateStatus overrides this afterwards. Encode and Decode must
 * stay mirror images: both branch on the same Normal/error split and use the same tag numbers, and
 * the nested Encoder only forwards to them.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Item
{
    [CLSCompliant(false)]
    public sealed class AttributeValue : IEquatable<AttributeValue>, IBACnetEncodable<AttributeValue>
    {
        private readonly ClassAttr id;

        private readonly BACnetValue value;

        private readonly Priority priority;

        private readonly Reliability reliability;

        private readonly DataType dataType;

        /// <summary>
        /// The only field that is not readonly, so that CopyAndUpdateStatus can assign it after
        /// construction.
        /// </summary>
        private Status status;

        private readonly DisplayData displayData;

        public Priority Priority
        {
            get
            {
                return this.priority;
            }
        }

        public Status Status
        {
            get
            {
                return this.status;
            }
        }

        public Reliability Reliability
        {
            get
            {
                return this.reliability;
            }
        }

        public DataType DataType
        {
            get
            {
                return this.dataType;
            }
        }

        public DisplayData DisplayData
        {
            get
            {
                return this.displayData;
            }
        }

        public ClassAttr ClassAttr
        {
            get
            {
                return this.id;
            }
        }

        /// <summary>
        /// Unwraps the BACnetValue to its raw object and returns null for an error result, because
        /// FromErrorData stores a null value.
        /// </summary>
        public object Value
        {
            get
            {
                if (this.value != null)
                {
                    return this.value.Value;
                }
                return null;
            }
        }

        /// <summary>
        /// Returns null for an encoded null value (IsNull), and also through ToString when there is
        /// no value at all; otherwise returns the value's own string form.
        /// </summary>
        public string ValueAsString
        {
            get
            {
                if (BACnetValue != null && BACnetValue.IsNull)
                {
                    return null;
                }
                return ToString();
            }
        }

        public BACnetValue BACnetValue
        {
            get
            {
                return this.value;
            }
        }

        /// <summary>
        /// Context tag numbers for the encoded fields. Decode reads the optional ones only in
        /// ascending tag order, so writer and reader must keep this order.
        /// </summary>
        private const byte AttrIdTag = 2;

        private const byte AttrValueTag = 4;

        private const byte AttrPriorityTag = 7;

        private const byte AttrReliabilityTag = 9;

        private const byte AttrDataTypeTag = 10;

        private const byte AttrDisplayDataTag = 13;

        /// <summary>
        /// Tag of the opening/closing pair that wraps an error code in place of the value fields.
        /// </summary>
        private const byte ErrorTag = 5;

        /// <summary>
        /// Unknown attribute holding BACnetValue.None; the status is Normal because the
        /// two-argument constructor always passes Status.Normal.
        /// </summary>
        public AttributeValue()
            : this(ClassAttr.Unknown, BACnetValue.None)
        {
        }

        /// <summary>
        /// Uses Priority.Highest, NoFaultDetected, DataType.Unknown and no display data, and the
        /// status is Normal whatever value is.
        /// </summary>
        public AttributeValue(ClassAttr classAttr, BACnetValue value)
            : this(classAttr, value, Priority.Highest, Reliability.NoFaultDetected, DataType.Unknown, Status.Normal, null)
        {
        }

        private AttributeValue(ClassAttr attributeId, BACnetValue value, Priority priority, Reliability reliability, DataType dataType, Status status, DisplayData displayData)
        {
            this.id = attributeId;
            this.value = value;
            this.priority = priority;
            this.reliability = reliability;
            this.dataType = dataType;
            // A non-null value means a good reading, so the passed status is kept only when value
            // is null. For example, FromErrorData(id, s) keeps s, while any call that has a value
            // ends as Normal.
            this.status = value == null ? status : Status.Normal;
            this.displayData = displayData;
        }

        /// <summary>
        /// Keeps this attribute's id and takes every other field from newValue. A null DisplayData
        /// in newValue keeps the current one, so an update without display metadata does not erase
        /// it. newValue must not be null, as its members are read directly.
        /// </summary>
        public AttributeValue CopyAndUpdate(AttributeValue newValue)
        {
            DisplayData displayData = newValue.DisplayData ?? this.DisplayData;
            return new AttributeValue(id, newValue.value, newValue.Priority, newValue.Reliability, newValue.DataType, newValue.Status, displayData);
        }

        /// <summary>
        /// The constructor resets status to Normal whenever value is non-null, so the object
        /// initializer assigns newStatus again afterwards. This lets a value-carrying attribute
        /// hold a non-Normal status, and such an instance then encodes as an error block instead of
        /// its value.
        /// </summary>
        public AttributeValue CopyAndUpdateStatus(Status newStatus)
        {
            return new AttributeValue(id, value, Priority, Reliability, DataType, newStatus, DisplayData)
            {
                status = newStatus
            };
        }

        public override string ToString()
        {
            if (BACnetValue != null)
            {
                return BACnetValue.ToString();
            }
            return null;
        }

        /// <summary>
        /// Compares all seven fields. GetHashCode uses only id and value, which equal instances
        /// always share, so hashing stays consistent.
        /// </summary>
        public bool Equals(AttributeValue attributeValue)
        {
            if (attributeValue == null)
            {
                return false;
            }
            if (!Equals(id, attributeValue.id))
            {
                return false;
            }
            if (!Equals(value, attributeValue.value))
            {
                return false;
            }
            if (!Equals(priority, attributeValue.priority))
            {
                return false;
            }
            if (!Equals(reliability, attributeValue.reliability))
            {
                return false;
            }
            if (!Equals(dataType, attributeValue.dataType))
            {
                return false;
            }
            if (!Equals(status, attributeValue.status))
            {
                return false;
            }
            if (!Equals(displayData, attributeValue.displayData))
            {
                return false;
            }
            return true;
        }

        public override bool Equals(object obj)
        {
            // Reference check first, then the field-by-field comparison; an object of another type
            // becomes null and compares unequal.
            return (this == obj) || Equals(obj as AttributeValue);
        }

        public override int GetHashCode()
        {
            return (id.GetHashCode() * 397) ^ (value == null ? 0 : value.GetHashCode());
        }

        public IBACnetEncoder<AttributeValue> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Encodes into a fresh writer and returns its bytes.
        /// </summary>
        public byte[] Encode()
        {
            BACnetWriter bACnetWriter = new BACnetWriter();
            Encode(bACnetWriter);
            return bACnetWriter.ToArray();
        }

        /// <summary>
        /// Always writes the attribute id first. A Normal status then writes the value and tags 4,
        /// 7, 9 and 10, plus tag 13 only when display data exists. Any other status writes only the
        /// status code, cast to ushort, inside opening and closing tag 5.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            writer.WriteEnumCS(ClassAttr, AttrIdTag);
            if (Status == Status.Normal)
            {
                writer.WriteAnyCS(BACnetValue, AttrValueTag);
                writer.WriteUnsignedCS((uint)Priority, AttrPriorityTag);
                writer.WriteEnumCS(Reliability, AttrReliabilityTag);
                writer.WriteEnumCS(DataType, AttrDataTypeTag);
                if (displayData != null)
                {
                    writer.WriteAnyCS(displayData.ToBACnetValue(), AttrDisplayDataTag);
                }
            }
            else
            {
                writer.WriteOpenCS(ErrorTag);
                ErrorEncoder.Instance.Encode((ushort)Status, writer);
                writer.WriteCloseCS(ErrorTag);
            }
        }

        public static AttributeValue Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Reads the id, then peeks: if tag 4 comes next the reading is a value result, and
        /// anything else is read as an error block. Fields absent from the stream keep the public
        /// constructor's defaults, so an encoding without tags 7 to 13 decodes to Highest,
        /// NoFaultDetected, Unknown and no display data.
        /// </summary>
        public static AttributeValue Decode(BACnetReader reader)
        {
            BACnetValue value = null;
            Priority priority = Priority.Highest;
            Reliability reliability = Reliability.NoFaultDetected;
            DataType dataType = DataType.Unknown;
            DisplayData displayData = null;
            Status status = Status.Normal;
            ushort attributeId = (ushort)reader.ReadEnumCS(AttrIdTag);
            if (reader.PeekAtTagNumberCS() == AttrValueTag)
            {
                value = reader.ReadAnyCS(AttrValueTag);
                // Each optional tag is peeked in the order Encode writes them; a tag that appears
                // out of this order is not consumed here.
                if (reader.PeekAtTagNumberCS() == AttrPriorityTag)
                {
                    priority = (Priority)(ushort)reader.ReadUnsignedCS(AttrPriorityTag);
                }
                if (reader.PeekAtTagNumberCS() == AttrReliabilityTag)
                {
                    reliability = (Reliability)(ushort)reader.ReadEnumCS(AttrReliabilityTag);
                }
                if (reader.PeekAtTagNumberCS() == AttrDataTypeTag)
                {
                    dataType = (DataType)(ushort)reader.ReadEnumCS(AttrDataTypeTag);
                }
                if (reader.PeekAtTagNumberCS() == AttrDisplayDataTag)
                {
                    displayData = DisplayData.FromBACnetValue(reader.ReadAnyCS(AttrDisplayDataTag));
                }
            }
            else
            {
                reader.ReadOpenTag(ErrorTag);
                status = (Status)ErrorEncoder.Instance.Decode(reader);
                reader.ReadCloseTag(ErrorTag);
            }
            // In the error branch value stays null, so the constructor keeps the decoded status;
            // in the value branch the status is Normal anyway.
            return new AttributeValue((ClassAttr)(int)attributeId, value, priority, reliability, dataType, status, displayData);
        }

        /// <summary>
        /// Builds a value result and rejects a null value, since a null value is what marks an
        /// error result.
        /// </summary>
        public static AttributeValue FromValueData(ClassAttr attributeId, BACnetValue value, Priority priority, Reliability reliability, DataType dataType, DisplayData displayData)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            return new AttributeValue(attributeId, value, priority, reliability, dataType, Status.Normal, displayData);
        }

        /// <summary>
        /// Builds an error result with no value and default metadata; the given status is kept
        /// because the value is null.
        /// </summary>
        public static AttributeValue FromErrorData(ClassAttr attributeId, Status status)
        {
            return new AttributeValue(attributeId, null, Priority.Highest, Reliability.NoFaultDetected, DataType.Unknown, status, null);
        }

        /// <summary>
        /// Adapter that lets generic encoding code reach the instance Encode and the static Decode;
        /// GetEncoder creates a new one on each call.
        /// </summary>
        private sealed class Encoder : BACnetEncoder<AttributeValue>
        {
            public override void Encode(AttributeValue data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override AttributeValue Decode(BACnetReader reader)
            {
                return AttributeValue.Decode(reader);
            }
        }
    }
}
