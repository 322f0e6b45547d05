/*
 * Holds the ten-slot BACnet list used as a display data union and gives typed views over its
 * slots. Each getter reads one slot by fixed index and returns a default when the slot holds a
 * different BACnet type; each setter overwrites that slot. Several views share slots: DD1 is read
 * as enum set, date or time bits, units or maximum length, and DD2 as enum set size or precision.
 * Callers must therefore use the views that match DataType. The display data classes start from
 * the default union, fill it, then call ToBACnetValue to get the list back.
 */
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace SolreTra.Garvevex.Item
{
    [CLSCompliant(false)]
    public class DisplayDataUnion
    {
        /// <summary>
        /// Holds at least ten entries when built from the defaults, from the typed constructor, or
        /// from an incoming list of six or more; the DD_ constants are its indices.
        /// </summary>
        private readonly IList<BACnetValue> displayData;

        // Properties in common with multiple display data types
        private const int DD_DATA_TYPE = 0;
        private const int DD_PROPS = 1;
        private const int DD_LABEL = 2;
        private const int DD_CATEGORY = 3;

        /// <summary>
        /// DD1 and DD2 have no fixed meaning; each is interpreted by whichever property reads it,
        /// depending on the data type.
        /// </summary>
        private const int DD_DD1 = 4;
        private const int DD_DD2 = 5;

        private const int DD_ATTR_STATUS = 6;
        private const int DD_MIN_VALUE = 7;
        private const int DD_MAX_VALUE = 8;
        private const int DD_EXTRA_DATA = 9;

        /// <summary>
        /// Five bits, all false, matching the five flags taken by SetAttributeProperties;
        /// AttributeProperties returns it when slot 1 is not a bit string.
        /// </summary>
        private static readonly BitString DefaultAttributeProperties = new BitString(false, false, false, false, false);

        /// <summary>
        /// Default slot values in index order: data type 0 as unsigned, cleared attribute bits,
        /// four empty slots, status enum 0, then the unknown minimum, maximum and extra markers
        /// from DisplayData. The parameterless constructor copies this list, so the shared
        /// read-only instance is never changed.
        /// </summary>
        private static readonly ReadOnlyCollection<BACnetValue> defaultList = new ReadOnlyCollection<BACnetValue>(new []
        {
            BACnetValue.UnsignedZero, BACnetValue.FromBitString(DefaultAttributeProperties), BACnetValue.None, BACnetValue.None,
            BACnetValue.None, BACnetValue.None, BACnetValue.FromEnum(0u), DisplayData.UnknownMinimum,
            DisplayData.UnknownMaximum, DisplayData.UnknownExtra
        });

        public DisplayDataUnion()
        {
            displayData = new List<BACnetValue>(defaultList);
        }

        public DisplayDataUnion(BACnetValue displayDataValue)
        {
            // Only list values are accepted; anything else throws ArgumentException before any
            // slot is read.
            if(!displayDataValue.IsList)
                throw new ArgumentException("Expected a JalberioList value");

            // The list returned here may be read-only or shared with the caller, so it is always
            // copied and the setters never write into it.
            displayData = new List<BACnetValue>(displayDataValue.ToList());

            // Pads shorter incoming lists up to ten slots. Each check sees the count left by the
            // one before it, so a six-entry list gains all four defaults (status, minimum,
            // maximum, extra), while an eight-entry list gains only maximum and extra.
            if (displayData.Count < defaultList.Count)
            {
                displayData = new List<BACnetValue>(displayData);

                if(displayData.Count == 6)
                    displayData.Add(BACnetValue.FromEnum(0u));
                if (displayData.Count == 7)
                    displayData.Add(DisplayData.UnknownMinimum);
                if (displayData.Count == 8)
                    displayData.Add(DisplayData.UnknownMaximum);
                if (displayData.Count == 9)
                    displayData.Add(DisplayData.UnknownExtra);
            }
        }

        /// <summary>
        /// Builds all ten slots in order and passes them to the list constructor, so no padding
        /// happens. Null optional arguments become None, which the matching getters report as their
        /// unknown value. The data type is stored as unsigned; the other numbers are stored as
        /// enumerated values.
        /// </summary>
        public DisplayDataUnion(DataType dataType, BitString attrProps, string label, AttributeCategory? category,
                                ushort? dd1, ushort? dd2, ushort? attrStatus) : this(BACnetValue.FromList(
        // ReSharper disable BuiltInTypeReferenceStyle
            new[] {
                    BACnetValue.FromUnsigned((uint) dataType),
                    BACnetValue.FromBitString(attrProps),
                    (label == null) ? BACnetValue.None : BACnetValue.FromString(label),
                    (!category.HasValue) ? BACnetValue.None : BACnetValue.FromEnum((UInt32)category.Value),
                    (!dd1.HasValue) ? BACnetValue.None : BACnetValue.FromEnum(dd1.Value),
                    (!dd2.HasValue) ? BACnetValue.None : BACnetValue.FromEnum(dd2.Value),
                    (!attrStatus.HasValue) ? BACnetValue.None : BACnetValue.FromEnum(attrStatus.Value),
                    DisplayData.UnknownMinimum, DisplayData.UnknownMaximum, DisplayData.UnknownExtra
                })) // ReSharper restore BuiltInTypeReferenceStyle
        {}

        public EnumSets EnumSet
        {
            get
            {
                // Only the low 16 bits of the stored enum survive the cast; for example, a stored
                // 0x10001 reads as set 1.
                BACnetValue entry = displayData[DD_DD1];

                if(entry.IsEnumerated)
                    return (EnumSets)(UInt16)entry.ToEnum();

                return EnumSets.Unknown;
            }

            set
            {
                // ReSharper disable once BuiltInTypeReferenceStyle
                BACnetValue entry = BACnetValue.FromEnum((UInt32)value);

                displayData[DD_DD1] = entry;
            }
        }

        public ushort EnumSetSize
        {
            get
            {
                BACnetValue entry = displayData[DD_DD2];

                if(entry.IsEnumerated)
                    return (ushort)entry.ToEnum();

                // 0xFFFF is the same value as EnumDisplayData.DefaultSetSize, so an unset size
                // reads as that default.
                return (0xFFFF);
            }

            set
            {
                BACnetValue entry = BACnetValue.FromEnum(value);

                displayData[DD_DD2] = entry;
            }
        }

        public BitString DateProperties
        {
            get
            {
                var entry = displayData[DD_DD1];

                // Rebuilds the bit string from the low byte of the stored enum; a slot that is not
                // enumerated gives the date defaults.
                return entry.IsEnumerated ? new BitString((byte) entry.ToEnum()) : DateDisplayData.DefaultDateProperties;
            }

            set
            {
                // Exactly eight bits are required because only the first byte from GetBytes is
                // stored.
                if(value.Length != 8)
                    throw new ArgumentException("Expected an 8-bit bitstring", "value");

                BACnetValue entry = BACnetValue.FromEnum(value.GetBytes()[0]);

                displayData[DD_DD1] = entry;
            }
        }

        public BitString TimeProperties
        {
            get
            {
                var entry = displayData[DD_DD1];

                return entry.IsEnumerated ? new BitString((byte)entry.ToEnum()) : TimeDisplayData.DefaultTimeProperties;
            }

            set
            {
                if (value.Length != 8)
                    throw new ArgumentException("Expected an 8-bit bitstring", "value");

                BACnetValue entry = BACnetValue.FromEnum(value.GetBytes()[0]);

                displayData[DD_DD1] = entry;
            }
        }

        public AttributeCategory Category
        {
            get
            {
                BACnetValue entry = displayData[DD_CATEGORY];

                if (entry.IsEnumerated)
                    return (AttributeCategory)(ushort)entry.ToEnum();

                return AttributeCategory.Unknown;
            }

            set
            {
                BACnetValue entry = BACnetValue.FromEnum((UInt32)value);

                displayData[DD_CATEGORY] = entry;
            }
        }

        public string Label
        {
            get
            {
                BACnetValue entry = displayData[DD_LABEL];

                // Any non-string slot, including the None written for a null label, reads as null.
                return entry.IsString ? entry.ToString() : null;
            }

            set
            {
                displayData[DD_LABEL] = (value==null) ? BACnetValue.None : BACnetValue.FromString(value);
            }
        }

        // Numeric Display Data properties

        public Units Units
        {
            get
            {
                BACnetValue entry = displayData[DD_DD1];

                // Either way, units that were never given read as 0xFFFF, because UnknownUnits in
                // NumericDisplayData has that value.
                if (entry.IsEnumerated)
                    return (Units)(ushort)entry.ToEnum();

                return NumericDisplayData.UnknownUnits;
            }

            set
            {
                BACnetValue entry = BACnetValue.FromEnum((UInt32)value);

                displayData[DD_DD1] = entry;
            }
        }

        public DisplayPrecision DisplayPrecision
        {
            get
            {
                BACnetValue entry = displayData[DD_DD2];

                if (entry.IsEnumerated)
                    return (DisplayPrecision)(ushort)entry.ToEnum();

                return NumericDisplayData.UnknownPrecision;
            }

            set
            {
                BACnetValue entry = BACnetValue.FromEnum((UInt32)value);

                displayData[DD_DD2] = entry;
            }
        }

        public DataType DataType
        {
            get
            {
                BACnetValue entry = displayData[DD_DATA_TYPE];

                // Data type is stored as unsigned, unlike most slots; any other kind of value
                // reads as DataType.Null.
                if (entry.IsUnsigned)
                    return (DataType) (ushort) entry.ToUnsigned();

                return DataType.Null;
            }

            set
            {
                BACnetValue entry = BACnetValue.FromUnsigned((UInt32) value);

                displayData[DD_DATA_TYPE] = entry;
            }
        }

        public BitString AttributeProperties
        {
            get
            {
                BACnetValue entry = displayData[DD_PROPS];

                return (entry.IsBitString) ? entry.ToBitString() : DefaultAttributeProperties;
            }

            set
            {
                BACnetValue entry = BACnetValue.FromBitString(value);

                displayData[DD_PROPS] = entry;
            }
        }

        public void SetAttributeProperties(bool writable, bool configurable, bool prioritized,
            bool nullable, bool dynamic)
        {
            AttributeProperties = new BitString(writable, configurable, prioritized, nullable, dynamic);
        }

        //The {dd1} field of the Display Data union is also the Maximum Length.  
        //{maxval} is empty so maximum length can be stored in  displayData[DD_DD1]
        //instead of creating a class specific for string datatype which would have made parsing the data difficult.
        public ushort MaximumLength
        {
            get
            {
                // Stored as unsigned rather than enumerated. EnumSet, Units and the bit-string
                // views therefore read a length in this slot as their defaults, and this getter
                // reads an enum there as 0xFFFF.
                BACnetValue entry = displayData[DD_DD1];

                if (entry.IsUnsigned)
                    return (ushort)entry.ToUnsigned();

                return 0xFFFF;
            }

            set
            {
                BACnetValue entry = BACnetValue.FromUnsigned(value);

                displayData[DD_DD1] = entry;
            }
        }

        /// <summary>
        /// Read-only; a slot that is not enumerated reads as status 0.
        /// </summary>
        public ObjectStatus AttributeStatus
        { get { return displayData[DD_ATTR_STATUS].IsEnumerated ? (ObjectStatus)(ushort)displayData[DD_ATTR_STATUS].ToEnum() : (ObjectStatus)0; } }


        public BACnetValue Minimum
        {
            get { return displayData[DD_MIN_VALUE]; }
            // Writes are silently dropped unless DataType is already numeric and
            // DisplayData.Validate accepts the value, so DataType must be set before Minimum and
            // Maximum.
            set
            {
                if(IsDataTypeNumeric() && DisplayData.Validate(value, DataType))
                    displayData[DD_MIN_VALUE] = value;
            }
        }

        public BACnetValue Maximum
        {
            get { return displayData[DD_MAX_VALUE]; }
            set
            {
                if(IsDataTypeNumeric() && DisplayData.Validate(value, DataType))
                    displayData[DD_MAX_VALUE] = value;
            }
        }

        private bool IsDataTypeNumeric()
        {
            var dt = DataType;

            // The 64-bit types, including Float64, count as numeric here along with the 32-bit
            // ones and Double.
            switch (dt)
            {
                case DataType.Unsigned:
                case DataType.Integer:
                case DataType.Float:
                case DataType.Double:
                case DataType.Unsigned64:
                case DataType.Integer64:
                case DataType.Float64:
                    return true;

                default:
                    return false;
            }
        }

        public BACnetValue ExtraData
        {
            get { return displayData[DD_EXTRA_DATA]; }
            // No checks here, unlike Minimum and Maximum; any value is stored as given.
            set { displayData[DD_EXTRA_DATA] = value; }
        }

        public BACnetValue ToBACnetValue()
        {
            // Returns every slot, including any padding added by the constructor, as one list
            // value.
            return BACnetValue.FromList(displayData);
        }
    }
}
