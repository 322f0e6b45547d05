using SolreTra.Garvevex.BACnet;
using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.TimeSeriesData
{
    /// <summary>
    /// A sequence of the attribute-value data for one Garvevex Device Object Reference Attribute with
    /// additional required extended metadata information describing the data.
    /// </summary>
    public class TimeSeriesUpdateAttribute : IEquatable<TimeSeriesUpdateAttribute>, IBACnetEncodable<TimeSeriesUpdateAttribute>
    {
        private readonly ushort attribute;
        private readonly ushort? enumSet;
        private readonly ushort? units;
        private readonly ushort? displayPrecision;
        private readonly bool? historicalData;
        private readonly BACnetEncodableList<TimeSeriesUpdateValue> attributeValues;

        /// <summary>
        /// This is the shared encoder for a single value, used both to build the list in the IList
        /// constructor and to decode each value in Decode.
        /// </summary>
        private static readonly IBACnetEncoder<TimeSeriesUpdateValue> UpdateValueEncoder = TimeSeriesUpdateValue.Encoder.Instance;

        /// <summary>
        /// Initializes a new instance of the <see cref="TimeSeriesUpdateAttribute"/> class.
        /// </summary>
        /// <param name="attribute">
        /// The <see cref="ushort"/> value containing the attribute-value data.
        /// </param>
        /// <param name="enumSet">
        /// Optional. The <see cref="ushort"/> value containing the enumerated string set for the attribute.
        /// E.g.: 1053=StartupDelay { 0=Off, 1=On, 2=Only During Occupancy, 3=Only Unoccupied }.
        /// </param>
        /// <param name="units">
        /// Optional. The <see cref="ushort"/> value containing the enumerated string set for the unit value for the attribute.
        /// E.g.: 95=Units { 95=Degrees Fahrenheit, 62=Degrees Celsius }.
        /// </param>
        /// <param name="displayPrecision">
        /// Optional. The <see cref="ushort"/> value containing the number of decimal places to display the attribute value
        /// with, if the attribute value is non-integer (Real).
        /// </param>
        /// <param name="historicalData">
        /// Optional. Whether to associate the attribute with historical data loggers based on the object's
        /// configuration in Garvevex.
        /// </param>
        /// <param name="values">
        /// The <see cref="IList{TimeSeriesUpdateValue}"/> list of attribute-value data for one Garvevex Device Object.
        /// </param>
        public TimeSeriesUpdateAttribute(ushort attribute, ushort? enumSet, ushort? units, ushort? displayPrecision, bool? historicalData, IList<TimeSeriesUpdateValue> values)
            : this(attribute, enumSet, units, displayPrecision, historicalData, new BACnetEncodableList<TimeSeriesUpdateValue>(values, UpdateValueEncoder))
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TimeSeriesUpdateAttribute"/> class.
        /// </summary>
        /// <param name="attribute">
        /// The <see cref="ushort"/> value containing the attribute-value data.
        /// </param>
        /// <param name="enumSet">
        /// Optional. The <see cref="ushort"/> value containing the enumerated string set for the attribute.
        /// E.g.: 1053=StartupDelay { 0=Off, 1=On, 2=Only During Occupancy, 3=Only Unoccupied }.
        /// </param>
        /// <param name="units">
        /// Optional. The <see cref="ushort"/> value containing the enumerated string set for the unit value for the attribute.
        /// E.g.: 95=Units { 95=Degrees Fahrenheit, 62=Degrees Celsius }.
        /// </param>
        /// <param name="displayPrecision">
        /// Optional. The <see cref="ushort"/> value containing the number of decimal places to display the attribute value
        /// with, if the attribute value is non-integer (Real).
        /// </param>
        /// <param name="historicalData">
        /// Optional. Whether to associate the attribute with historical data loggers based on the object's
        /// configuration in Garvevex.
        /// </param>
        /// <param name="values">
        /// The <see cref="BACnetEncodableList{TimeSeriesUpdateValue}"/> list of attribute-value data for one Garvevex Device Object.
        /// </param>
        public TimeSeriesUpdateAttribute(ushort attribute, ushort? enumSet, ushort? units, ushort? displayPrecision, bool? historicalData, BACnetEncodableList<TimeSeriesUpdateValue> values)
        {
            // Only the value list is required. All the metadata fields may be null, and Encode
            // dereferences this list without a check.
            if (values == null)
            {
                throw new ArgumentNullException(nameof(values));
            }

            this.attribute = attribute;
            this.enumSet = enumSet;
            this.units = units;
            this.displayPrecision = displayPrecision;
            this.historicalData = historicalData;
            // This constructor keeps the given list instance itself. Later changes made through
            // that reference alter what Equals, GetHashCode and Encode see for this object.
            attributeValues = values;
        }

        /// <summary>
        /// Gets the value containing the attribute-value data.
        /// </summary>
        public ushort Attribute
        {
            get
            {
                return attribute;
            }
        }

        /// <summary>
        /// Gets the value containing the enumerated string set for the attribute.
        /// E.g.: 1053=StartupDelay { 0=Off, 1=On, 2=Only During Occupancy, 3=Only Unoccupied }.
        /// </summary>
        public ushort? EnumSet
        {
            get
            {
                return enumSet;
            }
        }

        /// <summary>
        /// Gets the value containing the enumerated string set for the unit value for the attribute.
        /// E.g.: 95=Units { 95=Degrees Fahrenheit, 62=Degrees Celsius }.
        /// </summary>
        public ushort? Units
        {
            get
            {
                return units;
            }
        }

        /// <summary>
        /// Gets the value containing the number of decimal places to display the attribute value
        /// with, if the attribute value is non-integer (Real).
        /// </summary>
        public ushort? DisplayPrecision
        {
            get
            {
                return displayPrecision;
            }
        }

        /// <summary>
        /// Gets a value indicating whether to associate the attribute with historical data loggers
        /// based on the object's configuration in Garvevex.
        /// </summary>
        public bool? HistoricalData
        {
            get
            {
                return historicalData;
            }
        }

        /// <summary>
        /// Gets the list of attribute-value data for one Garvevex Device Object <see cref="BACnetEncodableList{TimeSeriesUpdateValue}"/>.
        /// </summary>
        public BACnetEncodableList<TimeSeriesUpdateValue> AttributeValues
        {
            get
            {
                return attributeValues;
            }
        }

        /// <summary>
        /// Gets the <see cref="IBACnetEncoder{TimeSeriesUpdateAttribute}"/> for the current <see cref="TimeSeriesUpdateAttribute"/>.
        /// </summary>
        /// <returns>
        /// A <see cref="IBACnetEncoder{TimeSeriesUpdateAttribute}"/> that can be used to encode the <see cref="TimeSeriesUpdateAttribute"/> to BACnet.
        /// </returns>
        public IBACnetEncoder<TimeSeriesUpdateAttribute> GetEncoder()
        {
            // Every instance returns the same singleton encoder. The encoder keeps no per-call
            // state, so it can be shared.
            return Encoder.Instance;
        }

        /// <summary>
        /// Encodes the current value into its byte representation.
        /// </summary>
        /// <returns>A byte array representation of the current value.</returns>
        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        /// <summary>
        /// Encodes the current value into its byte representation and appends it to the provided <see cref="BACnetWriter"/>.
        /// </summary>
        /// <param name="writer">The <see cref="BACnetWriter"/> to add the encoded value to.</param>
        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        /// <summary>
        /// Decodes the value from it's byte representation by reading from the provided <paramref name="reader" />.
        /// </summary>
        /// <param name="reader">The <see cref="BACnetReader" /> to read encoded data from.</param>
        /// <returns>The value read from the <paramref name="reader" />.</returns>
        public static TimeSeriesUpdateAttribute Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        /// <summary>
        /// Decodes the value from it's byte representation.
        /// </summary>
        /// <param name="payload">A byte array contain the encoded value.</param>
        /// <returns>The value that was decoded from the byte array.</returns>
        public static TimeSeriesUpdateAttribute Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        /// <summary>
        /// Indicates whether the current value is equal to another value of its type.
        /// </summary>
        /// <param name="other">
        /// An value to compare with this value.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if the current value is equal to the <paramref name="other"/> parameter; otherwise, <see langword="false"/>.
        /// </returns>
        public bool Equals(TimeSeriesUpdateAttribute other)
        {
            // No == operator is declared on this type, so this is a plain reference test against
            // null.
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // Lifted == on the nullable fields treats two nulls as equal and a null against any
            // value as unequal. For example, null and 0 for units are not equal. The static Equals
            // call tolerates a null list and defers to the list type's own Equals, so value
            // equality of the values depends on that override.
            return attribute == other.attribute
                && enumSet == other.enumSet
                && units == other.units
                && displayPrecision == other.displayPrecision
                && historicalData.Equals(other.historicalData)
                && Equals(attributeValues, other.attributeValues);
        }

        /// <summary>
        /// Indicates whether the current value is equal to another object.
        /// </summary>
        /// <param name="obj">The object to compare with the current value.</param>
        /// <returns>
        /// <see langword="true"/> if the current value is equal to the <paramref name="obj"/> parameter; otherwise, <see langword="false"/>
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

            // The exact type must match, so an instance of a derived type never equals a base
            // instance. This keeps Equals symmetric in both directions.
            return obj.GetType() == GetType() && Equals((TimeSeriesUpdateAttribute)obj);
        }

        /// <summary>
        /// Gets the hash code for the current object.
        /// </summary>
        /// <returns>The hash code for the current value.</returns>
        public override int GetHashCode()
        {
            // The unchecked block lets the multiply by 397 wrap on overflow instead of throwing in
            // a checked build. A null nullable hashes to 0, the same as a stored 0, which is
            // allowed because hash collisions do not break equality.
            unchecked
            {
                var hashCode = attribute.GetHashCode();
                hashCode = (hashCode * 397) ^ enumSet.GetHashCode();
                hashCode = (hashCode * 397) ^ units.GetHashCode();
                hashCode = (hashCode * 397) ^ displayPrecision.GetHashCode();
                hashCode = (hashCode * 397) ^ historicalData.GetHashCode();
                // The hash uses the same six fields as Equals, so equal instances hash alike only
                // as long as the list's GetHashCode agrees with its Equals.
                hashCode = (hashCode * 397) ^ attributeValues.GetHashCode();
                return hashCode;
            }
        }

        /// <summary>
        /// An <see cref="IBACnetEncoder{TimeSeriesUpdateAttribute}"/> used to encode the <see cref="TimeSeriesUpdateAttribute"/> class.
        /// This is defined as a nested class so that any users of the outer class do not have IntelliSense issues with the
        /// encoder methods when using/accessing the parent class.
        /// </summary>
        public class Encoder : BACnetEncoder<TimeSeriesUpdateAttribute>
        {
            /// <summary>
            /// The context tag number of the <see cref="TimeSeriesUpdateAttribute"/>'s attribute property.
            /// </summary>
            private const int TagAttribute = 1;

            /// <summary>
            /// The context tag number of the <see cref="TimeSeriesUpdateAttribute"/>'s enumSet property.
            /// </summary>
            private const int TagEnumSet = 2;

            /// <summary>
            /// The context tag number of the <see cref="TimeSeriesUpdateAttribute"/>'s units property.
            /// </summary>
            private const int TagUnits = 3;

            /// <summary>
            /// The context tag number of the <see cref="TimeSeriesUpdateAttribute"/>'s displayPrecision property.
            /// </summary>
            private const int TagDisplayPrecision = 4;

            /// <summary>
            /// The context tag number of the <see cref="TimeSeriesUpdateAttribute"/>'s historicalData property.
            /// </summary>
            private const int TagHistoricalData = 5;

            /// <summary>
            /// The context tag number of indicating the <see cref="TimeSeriesUpdateValue"/> attribute value does not exist.
            /// </summary>
            private const int TagValueNotExists = 6;

            /// <summary>
            /// The context tag number of indicating the <see cref="TimeSeriesUpdateValue"/> attribute value exists.
            /// </summary>
            private const int TagValueExists = 7;

            /// <summary>
            /// The singleton instance of the <see cref="TimeSeriesUpdateAttribute.Encoder"/> encoder used to encode the <see cref="TimeSeriesUpdateAttribute"/> type.
            /// </summary>
            public static readonly TimeSeriesUpdateAttribute.Encoder Instance = new TimeSeriesUpdateAttribute.Encoder();

            /// <summary>
            /// Initializes a new instance of the <see cref="TimeSeriesUpdateAttribute.Encoder"/> class.
            /// </summary>
            public Encoder()
            {
            }

            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(TimeSeriesUpdateAttribute data, BACnetWriter writer)
            {
                // Write order is part of the format. Tag 1 comes first, then tags 2 to 5 in
                // ascending order, then the values, because Decode peeks for each tag only once,
                // in this order. A null optional is left out entirely rather than written as a
                // placeholder, and it decodes back to null.
                writer.WriteEnumCS(data.attribute, TagAttribute);

                if (data.enumSet.HasValue == true)
                {
                    writer.WriteEnumCS(data.enumSet.Value, TagEnumSet);
                }

                if (data.units.HasValue == true)
                {
                    writer.WriteEnumCS(data.units.Value, TagUnits);
                }

                if (data.displayPrecision.HasValue == true)
                {
                    writer.WriteEnumCS(data.displayPrecision.Value, TagDisplayPrecision);
                }

                if (data.historicalData.HasValue == true)
                {
                    // Historical data is written as a context-tagged boolean rather than an enum.
                    // Decode reads tag 5 back with the matching boolean reader.
                    writer.WriteBooleanCS(data.historicalData.Value, TagHistoricalData);
                }

                data.attributeValues.Encode(writer);
            }

            /// <summary>
            /// Decodes the value from it's byte representation.
            /// </summary>
            /// <param name="reader">The <see cref="BACnetReader" /> to read encoded data from.</param>
            /// <returns>
            /// The value that was decoded by the reader.
            /// </returns>
            public override TimeSeriesUpdateAttribute Decode(BACnetReader reader)
            {
                // Each optional field starts as null, meaning its tag was not on the wire. The
                // fields keep that meaning when passed to the constructor.
                ushort? enumSet = null;
                ushort? units = null;
                ushort? displayPrecision = null;
                bool? historicalData = null;
                var values = new List<TimeSeriesUpdateValue>();

                // The attribute id under tag 1 is mandatory and is read without peeking, so the
                // payload must begin with it.
                var attr = reader.ReadEnum16CS(TagAttribute);

                // The optional fields are peeked in the fixed order 2, 3, 4, 5, which is the same
                // order Encode writes them. A field that arrives after a higher-numbered one is
                // not matched here. It also stops the value loop, since it is neither 6 nor 7.
                if (reader.PeekAtTagNumberCS() == TagEnumSet)
                {
                    enumSet = reader.ReadEnum16CS(TagEnumSet);
                }

                if (reader.PeekAtTagNumberCS() == TagUnits)
                {
                    units = reader.ReadEnum16CS(TagUnits);
                }

                if (reader.PeekAtTagNumberCS() == TagDisplayPrecision)
                {
                    displayPrecision = reader.ReadEnum16CS(TagDisplayPrecision);
                }

                if (reader.PeekAtTagNumberCS() == TagHistoricalData)
                {
                    historicalData = reader.ReadBooleanCS(TagHistoricalData);
                }

                // Values carry no list wrapper on the wire. They are read one at a time for as
                // long as the next context tag is 6 (value absent) or 7 (value present), so the
                // list encoding written by Encode must start every value with one of those two
                // tags. Any other tag ends the loop and is left unread for the caller. When no
                // such tag follows, the result has an empty value list.
                while (reader.PeekAtTagNumberCS() == TagValueNotExists || reader.PeekAtTagNumberCS() == TagValueExists)
                {
                    values.Add(UpdateValueEncoder.Decode(reader));
                }

                // This goes through the IList overload, which wraps the collected values with
                // UpdateValueEncoder so they can be encoded again.
                return new TimeSeriesUpdateAttribute
                    (
                        attr,
                        enumSet,
                        units,
                        displayPrecision,
                        historicalData,
                        values
                    );
            }
        }
    }
}
