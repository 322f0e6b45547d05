/*
 * Holds a date-time meant to be in UTC plus a time-zone EnumWrapper, and moves it between XML, a
 * binary stream and BACnet messages. XML and BACnet use the fixed second-precision text of
 * FormattedUtcDateTime. Save and Restore write round-trip text and keep sub-second precision.
 * Setting FormattedUtcDateTime resets the zone to the UTC id, so constructors that take a zone set
 * it after the text. A static logger shared by every instance receives warnings from
 * DateTimeUtcNow.
 */
using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.Logging;

namespace SolreTra.GarvevexIII
{
    [Serializable()]
    public sealed class TimeStamp
    {
        /// <summary>
        /// The quoted literals keep the pattern culture independent. Output has whole seconds and
        /// ends in a literal Z, so any fractional seconds are dropped.
        /// </summary>
        public const string UtcFormat = "yyyy'-'MM'-'dd'T'HH':'mm':'ss'Z'";

        /// <summary>
        /// Object type passed to every EnumWrapper this class creates.
        /// </summary>
        private const ushort TimeZoneEnumObjectType = 576;

        private const ushort UtcTimeZoneEnumId = 0;

        /// <summary>
        /// Replaces the one logger shared by all TimeStamp code.
        /// </summary>
        public static void SetLogger(ILog log)
        {
            _log = log;
        }


        public TimeStamp()
        {
        }

        public TimeStamp(DateTime Value, ushort TimeZoneEnumID)
        {
            UtcDateTime = Value;
            TimeZoneEnum = new EnumWrapper(TimeZoneEnumObjectType, TimeZoneEnumID);

        }

        public TimeStamp(DateTime Value) : this(Value, UtcTimeZoneEnumId)
        {
        }

        /// <summary>
        /// The text must be set before the zone, because the FormattedUtcDateTime setter overwrites
        /// TimeZoneEnum with the UTC id.
        /// </summary>
        public TimeStamp(string formattedUtcDateTime, ushort timeZoneId)
        {
            FormattedUtcDateTime = formattedUtcDateTime;
            TimeZoneEnum = new EnumWrapper(TimeZoneEnumObjectType, timeZoneId);
        }

        public TimeStamp(string formattedUtcDateTime) : this(formattedUtcDateTime, (ushort)0)
        {
            TimeZoneEnum = new EnumWrapper(TimeZoneEnumObjectType, UtcTimeZoneEnumId);
        }
        
        /// <summary>
        /// Converts the given string into a TimeStamp object, specifying the TimeZoneEnumId
        /// </summary>
        /// <param name="Value"></param>
        /// <returns></returns>
        public static TimeStamp FromString(string Value, ushort TimeZoneEnumID)
        {
            // DateTime.Parse uses the current culture; a value with an offset is converted to UTC,
            // and one without an offset is kept as a UTC value.
            DateTime Val = DateTime.Parse(Value, null, DateTimeStyles.AdjustToUniversal);
            return new TimeStamp(Val, TimeZoneEnumID);
        }

        [XmlIgnore]
        public static DateTime DateTimeUtcNow
        {
            get
            {
                // Required to counteract Mono's lack of SystemTimeChange event.
                var isWindows = RuntimeInformation.IsOSPlatform(OSPlatform.Windows);

                if (isWindows)
                {
                    try
                    {
                        // Calls the non-public static TimeZone.ResetTimeZone through reflection so
                        // cached zone data is cleared before the clock is read. A missing method
                        // or failed call is caught and logged as a warning, and the current time
                        // is still returned.
                        typeof(System.TimeZone).GetMethod("ResetTimeZone", BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.DeclaredOnly).Invoke(null, null);
                    }
                    catch (Exception ex)
                    {
                        _log.Write(Level.Warning, "An error occurred trying to access a non-public .NET method through reflection.  Verify .NET did not change implementation of TimeZone class.  " + ex.Message);
                    }
                }

                return DateTime.UtcNow;
            }
        }

        [XmlElement("utc_date_time")]
        public string FormattedUtcDateTime
        {
            // Formats the stored value as it is, without converting its kind, so it must already
            // hold UTC time.
            get => this.utcDateTime.ToString(UtcFormat, DateTimeFormatInfo.InvariantInfo);
            set
            {
                // ParseExact throws FormatException for text that does not match UtcFormat
                // exactly, including text with fractional seconds.
                this.utcDateTime = DateTime.ParseExact(value, UtcFormat, DateTimeFormatInfo.InvariantInfo);
                this.TimeZoneEnum = new EnumWrapper(TimeZoneEnumObjectType, UtcTimeZoneEnumId);
            }
        }

        [XmlIgnore]
        public DateTime UtcDateTime
        {
            get
            {
                return utcDateTime;
            }

            set
            {
                utcDateTime = value;
            }
        }

        private DateTime utcDateTime;

        [XmlElement("time_zone_enum")]
        public EnumWrapper TimeZoneEnum = null;



        public static void Save(TimeStamp ts, BinaryWriter writer)
        {
            if (null == ts)
            {
                writer.Write(false);
                return;
            }

            // Layout: presence flag, round-trip date text, a second flag for the zone, then the
            // EnumWrapper data. Restore reads the same sequence.
            writer.Write(true);

            // The round-trip format is culture independent and keeps sub-second precision.
            writer.Write(ts.UtcDateTime.ToString("o", CultureInfo.InvariantCulture));

            if (null == ts.TimeZoneEnum)
            {
                writer.Write(false);
                return;
            }

            writer.Write(true);

            EnumWrapper.Save(ts.TimeZoneEnum, writer);
        }

        public static TimeStamp Restore(BinaryReader reader)
        {
            bool hadValue = reader.ReadBoolean();
            if (!hadValue)
            {
                return null;
            }

            var ts = new TimeStamp();
            ts.UtcDateTime = ParseSaved(reader.ReadString());

            hadValue = reader.ReadBoolean();
            if (hadValue)
            {
                ts.TimeZoneEnum = EnumWrapper.Restore(reader);
            }

            return ts;
        }

        /// <summary>
        /// Reads a saved date: the round-trip text that Save writes, or the culture's text of older saves.
        /// </summary>
        internal static DateTime ParseSaved(string text)
        {
            // Text written by Save parses with the "o" pattern; anything else falls back to
            // DateTime.Parse under the current culture.
            return DateTime.TryParseExact(text, "o", CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out DateTime parsed)
                ? parsed
                : DateTime.Parse(text);
        }

        /// <summary>
        /// Helper method to encode TimeStamp to bacnet message
        /// </summary>
        /// <param name="writer"></param>
        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringAP(FormattedUtcDateTime);
        }

        /// <summary>
        /// Helper method to decode TimeStamp from bacnet
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        public static TimeStamp Decode(BACnetReader reader)
        {
            // Only the text travels, so a decoded TimeStamp always gets the UTC zone id, whatever
            // zone the encoded one had.
            return new TimeStamp(reader.ReadStringAP());
        }

        /// <summary>
        /// Shared by all instances and replaced through SetLogger.
        /// </summary>
        private static ILog _log = new DummyLog();
    }
}
