using System;
using System.Text;

namespace SolreTra.Garvevex.BACnet
{
    /// <summary>
    /// Represents a time, with maximum granularity of a hundredth of a second.
    /// Specific portions (hours, minutes, seconds, or hundreths of a second) can be unspecified
    /// </summary>
    public struct BACnetTime
    {
        /// <summary> The hour. </summary>
        private readonly byte hour;
        
        /// <summary> The minute. </summary>
        private readonly byte minute;
        
        /// <summary> The second. </summary>
        private readonly byte second;
        
        /// <summary> The hundredth. </summary>
        private readonly byte hundredth;
        
        /// <summary>
        /// Byte value that represents an unspecified portion of the time
        /// </summary>
        private const byte UnspecifiedByte = Byte.MaxValue;

        /// <summary>
        /// The string that represents an unspecified portion of the time
        /// </summary>
        private const string UnspecifiedChar = "*";

        /// <summary>
        /// The character that seperates portions of the time.
        /// </summary>
        private const char Seperator = '.';

        /// <summary> Gets the hours.</summary> <value> The hours. </value>
        public byte Hour
        {
            get
            {
                return this.hour;
            }
        }

        /// <summary> Gets the minutes.</summary> <value> The minutes. </value>
        public byte Minute
        {
            get
            {
                return this.minute;
            }
        }

        /// <summary> Gets the seconds.</summary> <value> The seconds. </value>
        public byte Second
        {
            get
            {
                return this.second;
            }
        }

        /// <summary> Gets as Hundredths of  a second.</summary> <value> The hundredth. </value>
        public byte Hundredth
        {
            get
            {
                return this.hundredth;
            }
        }

        /// <summary> Initializes a new instance of the <see cref="BACnetTime" /> struct. </summary>
        /// <param name="hour">      hour. </param>
        /// <param name="minute">    minute. </param>
        /// <param name="second">    second. </param>
        /// <param name="hundredth"> The hundredth. </param>
        public BACnetTime(byte hour, byte minute, byte second, byte hundredth)
        {
            this.hour = hour;
            this.minute = minute;
            this.second = second;
            this.hundredth = hundredth;
        }

        /// <summary> Initializes a new instance of the <see cref="BACnetTime" /> struct from a DateTime
        /// struct.</summary>
        /// <param name="dt"> A DateTime to use. </param>
        public BACnetTime(DateTime dt)
        {
            this.hour = Convert.ToByte(dt.Hour);
            this.minute = Convert.ToByte(dt.Minute);
            this.second = Convert.ToByte(dt.Second);
            // Milliseconds are truncated to hundredths, e.g. 999 ms becomes 99.
            this.hundredth = Convert.ToByte(dt.Millisecond / 10);
        }

        /// <summary>
        /// A default time (HH.MM.SS.MS) of 0.0.0.0 .
        /// </summary>
        private static readonly BACnetTime Default = new BACnetTime(0, 0, 0, 0);

        /// <summary>
        /// A constant that specifies an unspecified time
        /// (*.*.*.*)
        /// </summary>
        public static readonly BACnetTime Unspecified = new BACnetTime(Byte.MaxValue, Byte.MaxValue, Byte.MaxValue, Byte.MaxValue);

        /// <summary>
        /// Returns a string in the format HH.MM.SS.MS. Unspecified fields are represented with a "*"
        /// </summary>
        /// <returns>A String.</returns>
        public override string ToString()
        {
            var bldr = new StringBuilder();

            AppendByte(bldr, this.hour);
            bldr.Append(Seperator);
            AppendByte(bldr, this.minute);
            bldr.Append(Seperator);
            AppendByte(bldr, this.second);
            bldr.Append(Seperator);
            AppendByte(bldr, this.hundredth);
            return bldr.ToString();
        }

        ///<summary>Appends a time scalar to the stringBuilder, UnspecifiedByte will be represented by the UnspecifiedChar ("*") string.</summary>
        /// <param name="bldr">The stringBuilder.</param>
        ///<param name="val">The scalar to append.</param>
        private static void AppendByte(StringBuilder bldr, byte val)
        {
            if (val == BACnetTime.UnspecifiedByte)
            {
                bldr.Append(UnspecifiedChar);
                return;
            }
            // This uses the numeric overload of Append, so the decimal value is written, not a
            // character.
            bldr.Append(val);
        }

        ///<summary>Parses a string containing a time in the format HH.MM.SS.MS</summary>
        ///<param name="value">The string containing the time</param>
        /// <returns> The parsed BACnetTime.</returns>
        public static BACnetTime Parse(string value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            BACnetTime target;
            if (!BACnetTime.TryParse(value, out target))
            {
                throw new FormatException();
            }
            return target;
        }

        ///<summary>Parses a string containing a time in the format HH.MM.SS.MS.</summary>
        ///<param name="value">The string containing the time. </param>
        /// <param name="result"> [out] The output. </param>
        /// <returns> true if it succeeds, false if it fails. </returns>
        public static bool TryParse(string value, out BACnetTime result)
        {
            result = BACnetTime.Default;
            if (String.IsNullOrEmpty(value))
            {
                return false;
            }
            // Exactly four parts are required; "12.30.00" or a trailing separator makes the parse
            // fail.
            var split = value.Split(new[] {BACnetTime.Seperator});
            if (split.Length == 4)
            {
                byte hr;
                if (!TryParseByte(split[0], out hr))
                {
                    return false;
                }

                byte min;
                if (!TryParseByte(split[1], out min))
                {
                    return false;
                }

                byte sec;
                if (!TryParseByte(split[2], out sec))
                {
                    return false;
                }

                byte hund;
                if (!TryParseByte(split[3], out hund))
                {
                    return false;
                }

                result = new BACnetTime(hr, min, sec, hund);
                return true;
            }
            return false;
        }

        ///<summary>Parses a string escalar to a byte, represents UnspecifiedChar ("*") as UnspecifiedByte.</summary>
        ///<param name="val">The string scalar.</param>
        ///<param name="result">[out] The parsed value.</param>
        /// <returns> return True if it succedes, false if it fails.</returns>
        private static bool TryParseByte(string val, out byte result)
        {
            // Only a lone "*" means unspecified; something like "*5" goes on to the numeric
            // parser.
            if (val == UnspecifiedChar)
            {
                result = BACnetTime.UnspecifiedByte;
                return true;
            }
            return StringValue.TryParseToByte(val, out result);
        }

        /// <summary> Gets a BACnetTime representing the current time.</summary> <value> A BACnetTime Object. </value>
        public static BACnetTime Now
        {
            get
            {
                // Local time is used, not UTC.
                var now = DateTime.Now;
                return new BACnetTime(
                    (byte) now.Hour,
                    (byte) now.Minute,
                    (byte) now.Second,
                    // convert from 1/1000 sec to 1/100 sec
                    (byte) (now.Millisecond / 10));
            }
        }
    }
}
