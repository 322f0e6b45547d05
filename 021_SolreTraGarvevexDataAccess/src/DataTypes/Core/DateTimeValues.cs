/*
 * Defines the time, date and binary values that write their own XML elements. GarvevexTime and
 * GarvevexDate carry the GarvevexSerializableValue attribute, so DeserializeGarvevexValue finds
 * their static Deserialize by element name. GarvevexBinary has no such attribute and writes
 * through the shared hexBinary path, which DeserializeGarvevexValue reads back as a plain byte[].
 * The enum lists property ids the data layer treats specially.
 */
using System;
using System.Globalization;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>A BACnet time: &lt;time&gt;hh:mm:ss.hh&lt;/time&gt;.</summary>
    [Serializable]
    [GarvevexSerializableValue("time")]
    public class GarvevexTime : ICustomSerializable
    {
        public GarvevexTime(byte hour, byte minute, byte second, byte hundredths)
        {
            Hour = hour; Minute = minute; Second = second; Hundredths = hundredths;
        }

        public byte Hour { get; private set; }
        public byte Minute { get; private set; }
        public byte Second { get; private set; }
        public byte Hundredths { get; private set; }

        public void Serialize(XmlWriter wrtr)
        {
            // Each field is padded to two digits; hundredths are taken modulo 100 so the text
            // keeps two digits, for example 125 is written as 25.
            wrtr.WriteElementString("time", string.Format(CultureInfo.InvariantCulture, "{0:00}:{1:00}:{2:00}.{3:00}", Hour, Minute, Second, Hundredths % 100));
        }

        public static GarvevexTime Deserialize(XmlReader rdr)
        {
            // Splitting on ':' and '.' gives three or four parts; "08:30:05" has no hundredths,
            // which then default to 0.
            string[] parts = rdr.ReadElementContentAsString().Split(':', '.');
            return new GarvevexTime(byte.Parse(parts[0], CultureInfo.InvariantCulture), byte.Parse(parts[1], CultureInfo.InvariantCulture),
                byte.Parse(parts[2], CultureInfo.InvariantCulture), parts.Length > 3 ? byte.Parse(parts[3], CultureInfo.InvariantCulture) : (byte)0);
        }
    }

    /// <summary>A BACnet date (year since 1900, month, day, weekday): &lt;date&gt;yyyy-mm-dd&lt;/date&gt;.</summary>
    [Serializable]
    [GarvevexSerializableValue("date")]
    public class GarvevexDate : ICustomSerializable
    {
        public GarvevexDate(byte year, byte month, byte day, byte weekday)
        {
            Year = year; Month = month; Day = day; Weekday = weekday;
        }

        public byte Year { get; private set; }
        public byte Month { get; private set; }
        public byte Day { get; private set; }
        public byte Weekday { get; private set; }

        public void Serialize(XmlWriter wrtr)
        {
            // Year holds years since 1900, so 124 is written as "2024"; the weekday is not part of
            // the text.
            wrtr.WriteElementString("date", string.Format(CultureInfo.InvariantCulture, "{0:0000}-{1:00}-{2:00}", 1900 + Year, Month, Day));
        }

        public static GarvevexDate Deserialize(XmlReader rdr)
        {
            DateTime date = DateTime.ParseExact(rdr.ReadElementContentAsString(), "yyyy-MM-dd", CultureInfo.InvariantCulture);
            // The weekday is rebuilt from the parsed date with the .NET numbering, Sunday 0
            // through Saturday 6.
            return new GarvevexDate((byte)(date.Year - 1900), (byte)date.Month, (byte)date.Day, (byte)date.DayOfWeek);
        }
    }

    /// <summary>A binary value: &lt;hexBinary&gt;..&lt;/hexBinary&gt;; empty unless bytes are given.</summary>
    [Serializable]
    public class GarvevexBinary : ICustomSerializable
    {
        /// <summary>
        /// Starts with an empty byte array, which writes an empty hexBinary element.
        /// </summary>
        public GarvevexBinary() : this(new byte[0]) { }

        public GarvevexBinary(byte[] data) { Data = data; }

        public byte[] Data { get; private set; }

        public void Serialize(XmlWriter wrtr)
        {
            // Writes through the shared byte[] path, so the output is an uppercase hex hexBinary
            // element.
            CustomSerializableObject.SerializeGarvevexValue(Data, wrtr);
        }
    }

    /// <summary>Property ids the data layer itself gives meaning to.</summary>
    public enum JalberioPropId : ushort
    {
        /// <summary>The value that switches a normalized element in its parent.</summary>
        PROP_ID_SWITCH = 85,
    }
}
