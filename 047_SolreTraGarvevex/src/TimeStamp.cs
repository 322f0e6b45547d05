using System;
using System.Diagnostics;
using System.Globalization;
using System.Reflection;
using System.Xml.Serialization ;

using SolreTra.Garvevex.DataAccess.DataTypes ;

namespace SolreTra.Garvevex
{
	/// <summary>
	/// Class containing the utc_date_time and time_zone_enum tags of the webservices.
	/// </summary>
	[Serializable]
	public sealed class TimeStamp
	{
		/// <summary>
		/// Fixed shape yyyy-MM-ddTHH:mm:ssZ with no fractional seconds and no offset, and the same
		/// pattern is used for both writing and parsing.
		/// </summary>
		public const string UtcFormat = "yyyy'-'MM'-'dd'T'HH':'mm':'ss'Z'";
		
		// underlying field
		private DateTime utcDateTime = new DateTime();

		/// <summary>
		/// UTC date time
		/// </summary>
		[ XmlElement("utc_date_time") ]
		public string FormattedUtcDateTime
		{
			get 
			{
				// Invariant culture keeps the text the same on every machine locale, and
				// sub-second precision is dropped here.
				return utcDateTime.ToString (UtcFormat, DateTimeFormatInfo.InvariantInfo);
			}
			set 
			{ 
				// Throws FormatException for any text not in exactly UtcFormat, for example text
				// with fractional seconds or a numeric offset.
				utcDateTime = DateTime.ParseExact (value, UtcFormat, DateTimeFormatInfo.InvariantInfo);
			}
		}

		[ XmlIgnore ]		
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

		/// <summary>
		/// time zone information.  This could specify the local time zone of the server
		/// or the time zone of the message being sent.
		/// </summary>
		[ XmlElement ("time_zone_enum") ]
		public GarvevexEnum TimeZoneEnum;
		
		public TimeStamp(){}

		public TimeStamp( DateTime Value, ushort TimeZoneEnumID)
		{
			UtcDateTime = Value;
			TimeZoneEnum = new GarvevexEnum (576, TimeZoneEnumID);
		}

		/// <summary>
		/// Parses with the current culture; text with an offset is converted to UTC, other text
		/// is stored unchanged as the UTC value.
		/// </summary>
		public static TimeStamp FromString (string Value, ushort TimeZoneEnumID)
		{
			return new TimeStamp (DateTime.Parse (Value, null, DateTimeStyles.AdjustToUniversal),TimeZoneEnumID);
		}
		
		[XmlIgnore]
		public static DateTime DateTimeUtcNow
		{
			get
			{
                // Refreshes the runtime's cached time zone data through a non-public method before
                // the clock is read. If the method cannot be found or invoked, the failure is only
                // traced and the UTC time is still returned.
                try
                {
                    System.Type t = typeof(System.TimeZone);
                    MethodInfo m = t.GetMethod("ResetTimeZone",
                                BindingFlags.Static |
                                BindingFlags.NonPublic |
                                BindingFlags.DeclaredOnly);
                    m.Invoke(null, null);
                }
                catch(Exception e)
                {
                    Utility.Trace(new TraceSwitch("General", null), TraceLevel.Warning,
                         "An error occurred trying to access a non-public .NET method through reflection.  " +
                        "Verify .NET did not change implementation of TimeZone class." + e.Message,
                        "TimeStamp", "DateTimeUtcNow");
                }

                // reset not required prior to calling this property, but it might
                // be required prior to converting a UTC time to local time.
                return DateTime.UtcNow;
			}
        }
	}
}
