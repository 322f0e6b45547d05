/*
 * Base type for attribute display metadata: label, category, data type, a bit string of attribute
 * properties, and optional minimum, maximum and extra values. FromBACnetValue reads a
 * DisplayDataUnion and picks the subclass from its data type. Each subclass's ToBACnetValue goes
 * the other way, filling a new union through the protected helper and adding its own fields. The
 * constructor checks minimum and maximum against the data type and replaces null values with the
 * Unknown sentinels. The Is* properties answer false and the To* methods throw unless a subclass
 * overrides them.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Item
{
    [CLSCompliant(false)]
    public abstract class DisplayData
    {
        public const AttributeCategory DefaultAttributeCategory = AttributeCategory.Unknown;

        /// <summary>
        /// Sentinels for absent bounds and extra data; all three are BACnetValue.None, which
        /// Validate accepts for any data type.
        /// </summary>
        public static readonly BACnetValue UnknownMinimum = BACnetValue.None;

        public static readonly BACnetValue UnknownMaximum = BACnetValue.None;

        public static readonly BACnetValue UnknownExtra = BACnetValue.None;

        /// <summary>
        /// Bits 0 to 4 back IsWritable through IsDynamic; a null bit string makes all five false.
        /// </summary>
        private readonly BitString attributeProps;

        private readonly string label;

        private readonly AttributeCategory category;

        private readonly DataType dataType;

        private readonly BACnetValue min;

        private readonly BACnetValue max;

        private readonly BACnetValue extra;

        private const int DD_PROP_W = 0;

        private const int DD_PROP_C = 1;

        private const int DD_PROP_Z = 2;

        private const int DD_PROP_N = 3;

        private const int DD_PROP_F = 4;

        public abstract BACnetValue ToBACnetValue();

        /// <summary>
        /// Extra data is not validated, but minimum and maximum are. A value that fails Validate
        /// throws ApplicationException naming the data type, for example a signed 40000 for Int16
        /// or an unsigned minimum for Real.
        /// </summary>
        protected DisplayData(BitString attributeProps, string label, AttributeCategory category, DataType dataType, BACnetValue min, BACnetValue max, BACnetValue extra)
        {
            this.attributeProps = attributeProps;
            this.label = label;
            this.category = category;
            this.dataType = dataType;
            this.extra = extra ?? UnknownExtra;
            if (min == null)
            {
                this.min = UnknownMinimum;
            }
            else
            {
                if (!Validate(min, dataType))
                {
                    throw new ApplicationException("Minimum data type should be " + dataType + " or is out of range for that data type");
                }
                this.min = min;
            }
            if (max == null)
            {
                this.max = UnknownMaximum;
                return;
            }
            if (!Validate(max, dataType))
            {
                throw new ApplicationException("Maximum data type should be " + dataType + " or is out of range for that data type");
            }
            this.max = max;
        }

        /// <summary>
        /// Returns true for BACnetValue.None with any data type. Otherwise the value's kind must
        /// match: UShortIndex needs unsigned 0 to 255, UInt16 unsigned 0 to 65535, Int16 signed
        /// -32768 to 32767, UInt8 and Int8 only unsigned or signed with no range check, Real single
        /// and Double double. Every other data type, Date or String for instance, accepts only a
        /// value equal to None, so such types cannot carry bounds.
        /// </summary>
        public static bool Validate(BACnetValue value, DataType dataType)
        {
            if (value == BACnetValue.None)
            {
                return true;
            }
            switch (dataType)
            {
                case DataType.UShortIndex:
                    // Example: an unsigned 300 for UShortIndex fails the range check, so the
                    // constructor throws.
                    return value.IsUnsigned && WithinRange(value.ToUnsigned(), 0u, 255u);
                case DataType.UInt16:
                    return value.IsUnsigned && WithinRange(value.ToUnsigned(), 0u, 65535u);
                case DataType.Int16:
                    return value.IsSigned && WithinRange(value.ToSigned(), -32768, 32767);
                case DataType.UInt8:
                    return value.IsUnsigned;
                case DataType.Int8:
                    return value.IsSigned;
                case DataType.Real:
                    return value.IsSingle;
                case DataType.Double:
                    return value.IsDouble;
                default:
                    return value.Equals(BACnetValue.None);
            }
        }

        private static bool WithinRange(int value, int min, int max)
        {
            return value >= min && value <= max;
        }

        private static bool WithinRange(uint value, uint min, uint max)
        {
            return value >= min && value <= max;
        }

        /// <summary>
        /// Reverses ToBACnetValue: reads the shared fields from the union, then only the extra
        /// fields the chosen subclass needs. Real and Double also read a DisplayPrecision, while
        /// the integer types do not. Any data type not listed falls to DefaultDisplayData, which
        /// drops minimum, maximum and extra data.
        /// </summary>
        public static DisplayData FromBACnetValue(BACnetValue displayDataValue)
        {
            if (displayDataValue == null)
            {
                throw new ArgumentNullException("displayDataValue");
            }
            DisplayDataUnion displayDataUnion = new DisplayDataUnion(displayDataValue);
            AttributeCategory category = displayDataUnion.Category;
            string label = displayDataUnion.Label;
            BitString attributeProperties = displayDataUnion.AttributeProperties;
            DataType dataType = displayDataUnion.DataType;
            switch (dataType)
            {
                default:
                    return new DefaultDisplayData(dataType, attributeProperties, label, category);
                case DataType.Enumerated:
                {
                    EnumSets enumSet = displayDataUnion.EnumSet;
                    ushort enumSetSize = displayDataUnion.EnumSetSize;
                    return new EnumDisplayData(attributeProperties, label, category, enumSet, enumSetSize, displayDataUnion.ExtraData);
                }
                case DataType.Real:
                case DataType.Double:
                {
                    Units units2 = displayDataUnion.Units;
                    BACnetValue minimum2 = displayDataUnion.Minimum;
                    BACnetValue maximum2 = displayDataUnion.Maximum;
                    DisplayPrecision displayPrecision = displayDataUnion.DisplayPrecision;
                    return new NumericDisplayData(dataType, attributeProperties, label, category, units2, displayPrecision, minimum2, maximum2, displayDataUnion.ExtraData);
                }
                case DataType.UInt8:
                case DataType.Int8:
                case DataType.UInt16:
                case DataType.Int16:
                case DataType.UShortIndex:
                {
                    Units units = displayDataUnion.Units;
                    BACnetValue minimum = displayDataUnion.Minimum;
                    BACnetValue maximum = displayDataUnion.Maximum;
                    return new NumericDisplayData(dataType, attributeProperties, label, category, units, minimum, maximum, displayDataUnion.ExtraData);
                }
                case DataType.Date:
                {
                    BitString dateProperties = displayDataUnion.DateProperties;
                    return new DateDisplayData(attributeProperties, label, category, dateProperties, displayDataUnion.ExtraData);
                }
                case DataType.Time:
                {
                    BitString timeProperties = displayDataUnion.TimeProperties;
                    return new TimeDisplayData(attributeProperties, label, category, timeProperties, displayDataUnion.ExtraData);
                }
                case DataType.String:
                {
                    ushort maximumLength = displayDataUnion.MaximumLength;
                    return new StringDisplayData(attributeProperties, label, category, maximumLength, displayDataUnion.ExtraData);
                }
            }
        }

        /// <summary>
        /// Writes the shared fields into a union supplied by a subclass's ToBACnetValue, which then
        /// sets its type-specific fields before converting. The stored bounds are written as they
        /// are, so unknown bounds go out as None.
        /// </summary>
        protected void ToBACnetValue(DisplayDataUnion displayData)
        {
            displayData.DataType = DataType;
            displayData.AttributeProperties = attributeProps;
            displayData.Label = label;
            displayData.Category = category;
            displayData.Minimum = Minimum;
            displayData.Maximum = Maximum;
            displayData.ExtraData = ExtraData;
        }

        public DataType DataType
        {
            get
            {
                return dataType;
            }
        }

        public AttributeCategory Category
        {
            get
            {
                return category;
            }
        }

        public string Label
        {
            get
            {
                return label;
            }
        }

        public BACnetValue Minimum
        {
            get
            {
                return min;
            }
        }

        public BACnetValue Maximum
        {
            get
            {
                return max;
            }
        }

        public BACnetValue ExtraData
        {
            get
            {
                return extra;
            }
        }

        /// <summary>
        /// Type tests that match the To* conversions below; false unless a subclass overrides them.
        /// </summary>
        public virtual bool IsNumericDisplayData
        {
            get
            {
                return false;
            }
        }

        public virtual bool IsEnumDisplayData
        {
            get
            {
                return false;
            }
        }

        public virtual bool IsDateDisplayData
        {
            get
            {
                return false;
            }
        }

        public virtual bool IsTimeDisplayData
        {
            get
            {
                return false;
            }
        }

        public virtual bool IsStringDisplayData
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Compares the seven shared fields but no subclass field, so DateDisplayData adds its own
        /// check in its own Equals.
        /// </summary>
        public bool Equals(DisplayData displayData)
        {
            if (displayData == null)
            {
                return false;
            }
            if (!Equals(attributeProps, displayData.attributeProps))
            {
                return false;
            }
            if (!Equals(label, displayData.label))
            {
                return false;
            }
            if (!Equals(category, displayData.category))
            {
                return false;
            }
            if (!Equals(dataType, displayData.DataType))
            {
                return false;
            }
            if (!Equals(Minimum, displayData.Minimum))
            {
                return false;
            }
            if (!Equals(Maximum, displayData.Maximum))
            {
                return false;
            }
            if (!Equals(ExtraData, displayData.ExtraData))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Reference check, then the shared-field comparison; DateDisplayData overrides this to
        /// compare its own fields as well.
        /// </summary>
        public override bool Equals(object obj)
        {
            return (this == obj) || Equals(obj as DisplayData);
        }

        public override int GetHashCode()
        {
            // Subclasses add their own fields to this hash of the fields that Equals compares.
            return (dataType.GetHashCode() * 397) ^ (label == null ? 0 : label.GetHashCode());
        }

        /// <summary>
        /// A subclass overrides the conversion and Is* property for its own type, as
        /// DateDisplayData does with ToDateDisplayData and IsDateDisplayData; any call not
        /// overridden lands here and throws.
        /// </summary>
        public virtual NumericDisplayData ToNumericDisplayData()
        {
            throw new InvalidCastException();
        }

        public virtual EnumDisplayData ToEnumDisplayData()
        {
            throw new InvalidCastException();
        }

        public virtual DateDisplayData ToDateDisplayData()
        {
            throw new InvalidCastException();
        }

        public virtual TimeDisplayData ToTimeDisplayData()
        {
            throw new InvalidCastException();
        }

        public virtual StringDisplayData ToStringDisplayData()
        {
            throw new InvalidCastException();
        }

        /// <summary>
        /// Reads bit 0 of the attribute property bit string; IsConfigurable through IsDynamic read
        /// bits 1 to 4 the same way, the indices held by the DD_PROP constants in order.
        /// </summary>
        public bool IsWritable
        {
            get
            {
                return attributeProps != null && attributeProps[0];
            }
        }

        public bool IsConfigurable
        {
            get
            {
                return attributeProps != null && attributeProps[1];
            }
        }

        public bool IsPrioritized
        {
            get
            {
                return attributeProps != null && attributeProps[2];
            }
        }

        public bool IsNullable
        {
            get
            {
                return attributeProps != null && attributeProps[3];
            }
        }

        public bool IsDynamic
        {
            get
            {
                return attributeProps != null && attributeProps[4];
            }
        }
    }
}
