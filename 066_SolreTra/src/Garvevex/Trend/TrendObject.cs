using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Represents a BACnet Trend Object contained in a trend ASW object
    /// </summary>
    [DefaultProperty("UserName")]
    public sealed class TrendObject : IEquatable<TrendObject>, IBACnetEncodable<TrendObject>
    {
        /// <summary>
        /// Context tags: 0 = optional value, 1 = samples
        /// </summary>
        private const byte TagOptionalValue = 0;
        private const byte TagSampleList = 1;

        private readonly string fqr;
        private readonly string dictionaryString;
        private readonly string name;
        private readonly ClassAttr classAttr;
        private readonly Units unitNumber;
        private readonly EnumSets enumSet;
        private readonly uint timeZoneId;
        private readonly DisplayPrecision displayPrecision;
        private readonly TrendObjectType type;
        private readonly bool hasChanges;
        private readonly BACnetValue optionalValue;
        private readonly ReadOnlyCollection<TrendSample> samples;

        /// <summary>
        /// Initializes a new instance of the <see cref="TrendObject"/> class.
        /// </summary>
        /// <param name="objectFQR">The object FQR.</param>
        /// <param name="dictionaryString">The dictionary string.</param>
        /// <param name="userName">Name of the user.</param>
        /// <param name="classAttr">The class attribute.</param>
        /// <param name="units">The units.</param>
        /// <param name="enumSet">The enum set.</param>
        /// <param name="timeZoneId">The time zone identifier.</param>
        /// <param name="displayPrecision">The display precision.</param>
        /// <param name="trendObjectType">Type of the trend object.</param>
        /// <param name="hasChanges">If set to <c>true</c> [has changes].</param>
        /// <param name="optionalValue">The optional value.</param>
        /// <param name="samples">The samples.</param>
        /// <exception cref="System.ArgumentNullException">
        /// objectFQR
        /// or
        /// dictionaryString
        /// or
        /// userName
        /// </exception>
        public TrendObject(string objectFQR, string dictionaryString, string userName, ClassAttr classAttr, Units units, EnumSets enumSet,
            uint timeZoneId, DisplayPrecision displayPrecision, TrendObjectType trendObjectType, bool hasChanges, BACnetValue optionalValue, IEnumerable<TrendSample> samples)
        {
            if (objectFQR == null)
            {
                throw new ArgumentNullException("objectFQR");
            }
            if (dictionaryString == null)
            {
                throw new ArgumentNullException("dictionaryString");
            }
            if (userName == null)
            {
                throw new ArgumentNullException("userName");
            }
            this.fqr = objectFQR;
            this.dictionaryString = dictionaryString;
            this.name = userName;
            this.classAttr = classAttr;
            this.unitNumber = units;
            this.enumSet = enumSet;
            this.timeZoneId = timeZoneId;
            this.displayPrecision = displayPrecision;
            this.type = trendObjectType;
            this.hasChanges = hasChanges;
            this.optionalValue = optionalValue;
            // Samples are copied into a new list, so later changes to the caller's sequence do not
            // affect this instance. A null sequence becomes an empty list, and an empty list still
            // encodes as an open and a close tag with nothing between them.
            var sampleList = samples == null ? new List<TrendSample>() : new List<TrendSample>(samples);
            this.samples = new ReadOnlyCollection<TrendSample>(sampleList);
        }

        /// <summary>
        /// Gets the object reference.
        /// </summary>
        /// <value>
        /// The object reference.
        /// </value>
        public string ObjectReference
        {
            get { return this.fqr; }
        }

        /// <summary>
        /// Gets the dictionary string.
        /// </summary>
        /// <value>
        /// The dictionary string.
        /// </value>
        public string DictionaryString
        {
            get { return this.dictionaryString; }
        }

        /// <summary>
        /// Gets the name of the user.
        /// </summary>
        /// <value>
        /// The name of the user.
        /// </value>
        public string UserName
        {
            get { return this.name; }
        }

        /// <summary>
        /// Gets the class attr.
        /// </summary>
        /// <value>
        /// The class attr.
        /// </value>
        public ClassAttr ClassAttr
        {
            get { return this.classAttr; }
        }

        /// <summary>
        /// Gets the units.
        /// </summary>
        /// <value>
        /// The units.
        /// </value>
        public Units Units
        {
            get { return this.unitNumber; }
        }

        /// <summary>
        /// Gets the enum set.
        /// </summary>
        /// <value>
        /// The enum set.
        /// </value>
        public EnumSets EnumSet
        {
            get { return this.enumSet; }
        }

        /// <summary>
        /// Gets the time zone id.
        /// </summary>
        /// <value>
        /// The time zone id.
        /// </value>
        public uint TimeZoneId
        {
            get { return this.timeZoneId; }
        }

        /// <summary>
        /// Gets the display precision.
        /// </summary>
        /// <value>
        /// The display precision.
        /// </value>
        public DisplayPrecision DisplayPrecision
        {
            get { return this.displayPrecision; }
        }

        /// <summary>
        /// Gets the type of the trend object.
        /// </summary>
        /// <value>
        /// The type of the trend object.
        /// </value>
        public TrendObjectType TrendObjectType
        {
            get { return this.type; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance has changes.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance has changes; otherwise, <c>false</c>.
        /// </value>
        public bool HasChanges
        {
            get { return this.hasChanges; }
        }

        /// <summary>
        /// Gets the trend samples.
        /// </summary>
        /// <value>
        /// The trend samples.
        /// </value>
        public IList<TrendSample> TrendSamples
        {
            get { return this.samples; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is digital.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is digital; otherwise, <c>false</c>.
        /// </value>
        public bool IsDigital
        {
            get { return this.type == TrendObjectType.Digital; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is boolean.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is boolean; otherwise, <c>false</c>.
        /// </value>
        public bool IsBoolean
        {
            get { return this.type == TrendObjectType.Boolean; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is numeric.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is numeric; otherwise, <c>false</c>.
        /// </value>
        public bool IsNumeric
        {
            get { return this.type == TrendObjectType.Numeric; }
        }

        /// <summary>
        /// Gets the sample count.
        /// </summary>
        /// <value>
        /// The sample count.
        /// </value>
        public int SampleCount
        {
            get { return this.samples.Count; }
        }

        /// <summary>
        /// Encodes the specified writer.
        /// </summary>
        /// <param name="writer">The writer.</param>
        public void Encode(BACnetWriter writer)
        {
            // The field order here is the wire order, and Decode reads the fields back in exactly
            // this sequence. Reordering, adding or removing a field in one method without the
            // other misaligns every field after it.
            writer.WriteStringAP(this.fqr);
            writer.WriteStringAP(this.dictionaryString);
            writer.WriteStringAP(this.name);
            writer.WriteEnumAP(this.classAttr);
            writer.WriteEnumAP(this.unitNumber);
            writer.WriteEnumAP(this.enumSet);
            // The time zone id is written as a full enumerated value, and Decode reads it back
            // with ReadEnumAP. It does not use the 16-bit read that the neighbouring enum fields
            // use.
            writer.WriteEnumAP(this.timeZoneId);
            writer.WriteEnumAP(this.displayPrecision);

            // The type is sent as an unsigned value rather than an enumerated one, to match
            // ReadUnsignedAP in Decode.
            writer.WriteUnsignedAP(this.type);
            writer.WriteBooleanAP(this.hasChanges);

            // The optional value is written only when it is present. Decode detects it by peeking
            // for open tag 0, so a null value round-trips as null.
            if (this.optionalValue != null)
            {
                writer.WriteAnyCS(this.optionalValue, TagOptionalValue);
            }
            // Samples are framed by context tag 1. The decoder keeps reading samples until it sees
            // the matching close tag, so no count is written.
            writer.WriteOpenCS(TagSampleList);
            foreach (TrendSample sample in this.samples)
            {
                sample.Encode(writer);
            }
            writer.WriteCloseCS(TagSampleList);
        }

        /// <summary>
        /// Encodes this instance.
        /// </summary>
        /// <returns></returns>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            this.Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns></returns>
        public static TrendObject Decode(BACnetReader reader)
        {
            string fqr = reader.ReadStringAP();
            // This field is passed to the constructor as the dictionary string.
            string description = reader.ReadStringAP();
            string name = reader.ReadStringAP();
            var classAttr = (ClassAttr) reader.ReadEnum16AP();
            var unitNumber = (Units) reader.ReadEnum16AP();
            var enumSet = (EnumSets) reader.ReadEnum16AP();

            // This is read with ReadEnumAP to mirror how Encode writes the time zone id.
            uint timeZone = reader.ReadEnumAP();

            var displayPrecison = (DisplayPrecision) reader.ReadEnum16AP();
            var type = (TrendObjectType) reader.ReadUnsignedAP();
            bool hasChanges = reader.ReadBooleanAP();

            BACnetValue optionalValue = null;
            // Tag 0 is present only if the encoder had a non-null optional value. Checking it with
            // a peek leaves the reader positioned on the sample-list tag when the value is absent.
            if (reader.PeekForOpenCS(TagOptionalValue))
            {
                optionalValue = reader.ReadAnyCS(TagOptionalValue);
            }

            var list = new List<TrendSample>();
            reader.ReadOpenTag(TagSampleList);
            // Each sample decoder must consume exactly one sample. The loop ends only at close tag
            // 1, so a zero-sample list yields an empty collection.
            while (!reader.PeekForCloseCS(TagSampleList))
            {
                list.Add(TrendSample.Decode(reader));
            }
            reader.ReadCloseTag(TagSampleList);

            // A null string read from the payload would make the constructor throw
            // ArgumentNullException.
            return new TrendObject(fqr, description, name, classAttr, unitNumber, enumSet, timeZone, displayPrecison, type, hasChanges, optionalValue, list);
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns></returns>
        public static TrendObject Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns></returns>
        public IBACnetEncoder<TrendObject> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Encoder for {TrendObject}
        /// </summary>
        private class Encoder : IBACnetEncoder<TrendObject>
        {
            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <returns></returns>
            public byte[] Encode(TrendObject data)
            {
                return data.Encode();
            }

            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public void Encode(TrendObject data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes the specified payload.
            /// </summary>
            /// <param name="payload">The payload.</param>
            /// <returns></returns>
            public TrendObject Decode(byte[] payload)
            {
                var reader = new BACnetReader(payload);
                return this.Decode(reader);
            }

            /// <summary>
            /// Decodes the specified reader.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns></returns>
            public TrendObject Decode(BACnetReader reader)
            {
                return TrendObject.Decode(reader);
            }
        }

        /// <summary>
        /// Returns true if the trend objects are identical values.
        /// </summary>
        public bool Equals(TrendObject other)
        {
            // Both sample sequences are compared element by element through EnumerableHelper, and
            // the optional value is compared with static Equals, so two nulls count as equal.
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(other, this))
            {
                return true;
            }

            return fqr == other.fqr &&
                   dictionaryString == other.dictionaryString &&
                   name == other.name &&
                   classAttr == other.classAttr &&
                   unitNumber == other.unitNumber &&
                   enumSet == other.enumSet &&
                   timeZoneId == other.timeZoneId &&
                   displayPrecision == other.displayPrecision &&
                   type == other.type &&
                   hasChanges == other.hasChanges &&
                   Equals(optionalValue, other.optionalValue) &&
                   EnumerableHelper.Equals(samples, other.samples);
        }

        /// <summary>
        /// Returns true if the objects are identical values.
        /// </summary>
        public override bool Equals(object obj)
        {
            // Here `is` accepts null as not equal. TrendObject is sealed, so no subclass can take
            // part.
            if (!(obj is TrendObject))
            {
                return false;
            }

            return Equals((TrendObject) obj);
        }

        /// <summary>
        /// Hashes the fqr and the attribute, which Equals also compares.
        /// </summary>
        public override int GetHashCode()
        {
            return ((fqr == null ? 0 : fqr.GetHashCode()) * 397) ^ classAttr.GetHashCode();
        }

    }
}
