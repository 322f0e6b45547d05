/*
 * Display metadata for date attributes: on top of the shared DisplayData fields it carries an
 * eight-bit set of date properties saying which date parts are shown and which may be blank. The
 * properties come either as a BitString or as PropertyFlags, which the constructor turns into a
 * BitString. A null BitString is allowed, and then every getter and ToBACnetValue fall back to
 * defaults that DefaultDateProperties and GetDefaultDateProp spell out identically.
 * DisplayData.FromBACnetValue creates this type for DataType.Date, and ToBACnetValue writes it
 * back through the same DisplayDataUnion.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Item
{
    [CLSCompliant(false)]
    public class DateDisplayData : DisplayData, IEquatable<DateDisplayData>
    {
        /// <summary>
        /// Flag values run opposite to the getters' bit indices: DisplayYear is 0x80 and index 0,
        /// while AllowBlankDayOfWeek is 0x1 and index 7.
        /// </summary>
        [Flags]
        public enum PropertyFlags : byte
        {
            AllowBlankDayOfWeek = 0x1,
            AllowBlankDayOfMonth = 0x2,
            AllowBlankMonth = 0x4,
            AllowBlankYear = 0x8,
            DisplayDayOfWeek = 0x10,
            DisplayDayOfMonth = 0x20,
            DisplayMonth = 0x40,
            DisplayYear = 0x80,
            /// <summary>
            /// 0x80 | 0x40 | 0x20: year, month and day of month, without day of week.
            /// </summary>
            DisplayYearMonthDay = 0xE0,
            /// <summary>
            /// All four display flags, 0x80 down to 0x10, with no blank allowances.
            /// </summary>
            DisplayAll = 0xF0
        }

        private const DataType MyDataType = DataType.Date;

        /// <summary>
        /// Indices 0 to 7: show year, month and day of month; hide day of week; forbid a blank
        /// year, month or day of month; allow a blank day of week. Must match GetDefaultDateProp.
        /// </summary>
        public static readonly BitString DefaultDateProperties = new BitString(new bool[8]
        {
            true,
            true,
            true,
            false,
            false,
            false,
            false,
            true
        });

        /// <summary>
        /// Can be null when built from a BitString; the getters then answer from
        /// GetDefaultDateProp.
        /// </summary>
        private readonly BitString dateProperties;

        /// <summary>
        /// Bit indices into dateProperties; the getters below read the same positions as literals.
        /// </summary>
        private const int DD_DATE_DISPLAY_YEAR = 0;

        private const int DD_DATE_DISPLAY_MONTH = 1;

        private const int DD_DATE_DISPLAY_DAY_MONTH = 2;

        private const int DD_DATE_DISPLAY_DAY_WEEK = 3;

        private const int DD_DATE_ALLOW_BLANK_YEAR = 4;

        private const int DD_DATE_ALLOW_BLANK_MONTH = 5;

        private const int DD_DATE_ALLOW_BLANK_DAY_MONTH = 6;

        private const int DD_DATE_ALLOW_BLANK_DAY_WEEK = 7;

        public DateDisplayData(BitString attributeProps, string label, AttributeCategory category, BitString dateProperties)
            : this(attributeProps, label, category, dateProperties, UnknownExtra)
        {
        }

        /// <summary>
        /// Minimum and maximum are passed as unknown, which the base Validate accepts for any data
        /// type.
        /// </summary>
        public DateDisplayData(BitString attributeProps, string label, AttributeCategory category, BitString dateProperties, BACnetValue extra)
            : base(attributeProps, label, category, DataType.Date, UnknownMinimum, UnknownMaximum, extra)
        {
            this.dateProperties = dateProperties;
        }

        public DateDisplayData(BitString attributeProps, string label, AttributeCategory category, PropertyFlags dateProperties)
            : this(attributeProps, label, category, dateProperties, UnknownExtra)
        {
        }

        /// <summary>
        /// The cast to byte turns the flags into a BitString, so the same getters serve both
        /// constructor forms.
        /// </summary>
        public DateDisplayData(BitString attributeProps, string label, AttributeCategory category, PropertyFlags dateProperties, BACnetValue extra)
            : base(attributeProps, label, category, DataType.Date, UnknownMinimum, UnknownMaximum, extra)
        {
            this.dateProperties = new BitString((byte)dateProperties);
        }

        public override BACnetValue ToBACnetValue()
        {
            DisplayDataUnion displayDataUnion = new DisplayDataUnion();
            ToBACnetValue(displayDataUnion);
            // A null dateProperties falls back to DefaultDateProperties.
            displayDataUnion.DateProperties = dateProperties ?? DefaultDateProperties;
            return displayDataUnion.ToBACnetValue();
        }

        /// <summary>
        /// Each getter reads one bit index of dateProperties, 0 here up to 7 for AllowNoDayWeek,
        /// and answers from GetDefaultDateProp when dateProperties is null.
        /// </summary>
        public bool DisplayYear
        {
            get
            {
                if (dateProperties != null)
                {
                    return dateProperties[0];
                }
                return GetDefaultDateProp(0);
            }
        }

        public bool DisplayMonth
        {
            get
            {
                if (dateProperties != null)
                {
                    return dateProperties[1];
                }
                return GetDefaultDateProp(1);
            }
        }

        public bool DisplayDayMonth
        {
            get
            {
                if (dateProperties != null)
                {
                    return dateProperties[2];
                }
                return GetDefaultDateProp(2);
            }
        }

        public bool DisplayDayWeek
        {
            get
            {
                if (dateProperties != null)
                {
                    return dateProperties[3];
                }
                return GetDefaultDateProp(3);
            }
        }

        /// <summary>
        /// Indices 4 to 7 are the blank allowances; with a null set, only AllowNoDayWeek defaults
        /// to true.
        /// </summary>
        public bool AllowNoYear
        {
            get
            {
                if (dateProperties != null)
                {
                    return dateProperties[4];
                }
                return GetDefaultDateProp(4);
            }
        }

        public bool AllowNoMonth
        {
            get
            {
                if (dateProperties != null)
                {
                    return dateProperties[5];
                }
                return GetDefaultDateProp(5);
            }
        }

        public bool AllowNoDayMonth
        {
            get
            {
                if (dateProperties != null)
                {
                    return dateProperties[6];
                }
                return GetDefaultDateProp(6);
            }
        }

        public bool AllowNoDayWeek
        {
            get
            {
                if (dateProperties != null)
                {
                    return dateProperties[7];
                }
                return GetDefaultDateProp(7);
            }
        }

        /// <summary>
        /// Mirrors DefaultDateProperties index by index: 0, 1, 2 and 7 are true and 3 to 6 are
        /// false. Any index outside 0 to 7 falls to the default branch and is false.
        /// </summary>
        private static bool GetDefaultDateProp(int property)
        {
            switch (property)
            {
                default:
                    return false;
                case 0:
                case 1:
                case 2:
                case 7:
                    return true;
                case 3:
                case 4:
                case 5:
                case 6:
                    return false;
            }
        }

        public override bool IsDateDisplayData
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Overrides the base version, which throws InvalidCastException.
        /// </summary>
        public override DateDisplayData ToDateDisplayData()
        {
            return this;
        }

        /// <summary>
        /// Equal only when the shared DisplayData fields match and the date property sets are equal
        /// or both null. A null set is not equal to DefaultDateProperties even though it behaves
        /// the same.
        /// </summary>
        public bool Equals(DateDisplayData dateData)
        {
            if (dateData == null)
            {
                return false;
            }
            return base.Equals((DisplayData)dateData) && Equals(dateProperties, dateData.dateProperties);
        }

        public override bool Equals(object obj)
        {
            return (this == obj) || Equals(obj as DateDisplayData);
        }

        /// <summary>
        /// Adds the date properties to the base hash, which covers the data type and label.
        /// </summary>
        public override int GetHashCode()
        {
            return base.GetHashCode() + 29 * ((dateProperties != null) ? dateProperties.GetHashCode() : 0);
        }
    }
}
