/*
 * Display data for time attributes, holding an eight-bit string of display and blank-entry flags
 * on top of the common DisplayData fields. The flag getters read bits by the DD_TIME_ indices.
 * When no bit string was given, they take each bit from GetDefaultTimeProp, which agrees with
 * DefaultTimeProperties. ToBACnetValue fills a default union through the base and stores the bits
 * in slot DD1 through the union's TimeProperties setter. Equality and hashing combine the base
 * with the bit string, treating a null bit string as a value of its own.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Item
{
    /// <summary>
    /// This class represnts the display data structure for Time data types
    /// </summary>
    [CLSCompliant(false)]
    public class TimeDisplayData : DisplayData
    {
        private const DataType MyDataType = DataType.Time;

        /// <summary>
        /// May be null: every getter checks for null and falls back to the defaults, and the bit
        /// count is not checked until ToBACnetValue.
        /// </summary>
        private readonly BitString timeDisplayData;

        public TimeDisplayData(BitString attributeProps, string label, AttributeCategory category, 
            BitString timeDisplayData)
            : this(attributeProps, label, category, timeDisplayData, UnknownExtra)
        {}

        /// <summary>
        /// Always passes DataType.Time with unknown minimum and maximum; a null bit string is kept
        /// as null.
        /// </summary>
        public TimeDisplayData(BitString attributeProps, string label, AttributeCategory category, 
            BitString timeDisplayData, BACnetValue extra)
            : base(attributeProps, label, category, MyDataType, UnknownMinimum, UnknownMaximum, extra)
        {            
            this.timeDisplayData = timeDisplayData;
        }

        public override BACnetValue ToBACnetValue()
        {
            var union = new DisplayDataUnion();
            ToBACnetValue(union);
            // Throws ArgumentException unless the bit string has exactly 8 bits. A null bit string
            // falls back to DefaultTimeProperties.
            union.TimeProperties = timeDisplayData ?? DefaultTimeProperties;
            return union.ToBACnetValue();
        }

        /// <summary>
        /// Bit positions in the eight-bit string. The first four flags choose which parts are
        /// shown, and the last four whether each part may be left blank, in the order hour, minute,
        /// second, fractional second.
        /// </summary>
        private const int DD_TIME_DISPLAY_HOUR = 0;
        private const int DD_TIME_DISPLAY_MIN = 1;
        private const int DD_TIME_DISPLAY_SEC = 2;
        private const int DD_TIME_DISPLAY_FRACT_SEC = 3;
        private const int DD_TIME_ALLOW_BLANK_HOUR = 4;
        private const int DD_TIME_ALLOW_BLANK_MIN = 5;
        private const int DD_TIME_ALLOW_BLANK_SEC = 6;
        private const int DD_TIME_ALLOW_BLANK_FRACT_SEC = 7;

        /// <summary>
        /// Shows hour, minute and second, hides the fractional part, and lets only the fractional
        /// part be blank; index by index it matches GetDefaultTimeProp.
        /// </summary>
        public static readonly BitString DefaultTimeProperties =
            new BitString(true, true, true, false, false, false, false, true);

        public bool DisplayHour
        {
            get
            {
                // A null bit string gives the default for this index instead of failing.
                return (timeDisplayData != null)
                           ? timeDisplayData[DD_TIME_DISPLAY_HOUR]
                           : GetDefaultTimeProp(DD_TIME_DISPLAY_HOUR);
            }
        }

        public bool DisplayMinute
        {
            get
            {
                return (timeDisplayData != null)
                           ? timeDisplayData[DD_TIME_DISPLAY_MIN]
                           : GetDefaultTimeProp(DD_TIME_DISPLAY_MIN);
            }
        }

        public bool DisplaySecond
        {
            get
            {
                return (timeDisplayData != null)
                            ? timeDisplayData[DD_TIME_DISPLAY_SEC]
                            : GetDefaultTimeProp(DD_TIME_DISPLAY_SEC);
            }
        }

        public bool DisplayHundredths
        {
            get
            {
                return (timeDisplayData != null)
                            ? timeDisplayData[DD_TIME_DISPLAY_FRACT_SEC]
                            : GetDefaultTimeProp(DD_TIME_DISPLAY_FRACT_SEC);
            }
        }

        public bool AllowNoHour
        {
            get
            {
                return (timeDisplayData != null)
                            ? timeDisplayData[DD_TIME_ALLOW_BLANK_HOUR]
                            : GetDefaultTimeProp(DD_TIME_ALLOW_BLANK_HOUR);
            }
        }

        public bool AllowNoMinute
        {
            get
            {
                return (timeDisplayData != null)
                            ? timeDisplayData[DD_TIME_ALLOW_BLANK_MIN]
                            : GetDefaultTimeProp(DD_TIME_ALLOW_BLANK_MIN);
            }
        }

        public bool AllowNoSecond
        {
            get
            {
                return (timeDisplayData != null)
                            ? timeDisplayData[DD_TIME_ALLOW_BLANK_SEC]
                            : GetDefaultTimeProp(DD_TIME_ALLOW_BLANK_SEC);
            }
        }

        public bool AllowNoHundredths
        {
            get
            {
                return (timeDisplayData != null)
                            ? timeDisplayData[DD_TIME_ALLOW_BLANK_FRACT_SEC]
                            : GetDefaultTimeProp(DD_TIME_ALLOW_BLANK_FRACT_SEC);
            }
        }

        public override bool IsTimeDisplayData
        { get { return true; } }

        public override TimeDisplayData ToTimeDisplayData()
        {
            return this;
        }

        /// <summary>
        /// Mirrors DefaultTimeProperties bit by bit without building a bit string; any index
        /// outside 0 to 7 gives false.
        /// </summary>
        private static bool GetDefaultTimeProp(int property)
        {
            switch (property)
            {
                case DD_TIME_DISPLAY_HOUR:
                case DD_TIME_DISPLAY_MIN:
                case DD_TIME_DISPLAY_SEC:
                case DD_TIME_ALLOW_BLANK_FRACT_SEC:
                    return true;

                case DD_TIME_DISPLAY_FRACT_SEC:
                case DD_TIME_ALLOW_BLANK_HOUR:
                case DD_TIME_ALLOW_BLANK_MIN:
                case DD_TIME_ALLOW_BLANK_SEC:
                    return false;
            }

            return false;
        }

        public bool Equals(TimeDisplayData timeData)
        {
            // If parameter is null, return false.
            if (ReferenceEquals(null, timeData))
                return false;

            // Optimization for a common success case.
            if (ReferenceEquals(this, timeData))
                return true;

            if (!base.Equals(timeData))            
                return false;            

            // Uses object.Equals, so two instances without bit strings match here, while a null
            // and a given bit string do not, even if the given bits equal the defaults.
            if (!object.Equals(timeDisplayData, timeData.timeDisplayData))            
                return false;            

            return true;
        }

        public override bool Equals(object obj)
        {
            // Optimization for a common success case.
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            return Equals(obj as TimeDisplayData);
        }

        public override int GetHashCode()
        {
            // A null bit string adds 0; otherwise its hash is scaled by 29 and added to the base
            // hash, so a base of 5 and a bit hash of 2 give 5 + 58 = 63.
            return base.GetHashCode() + (29 * ((timeDisplayData != null) ?timeDisplayData.GetHashCode() :0));
        }
    }
}
