namespace SolreTra.Garvevex.BACnet
{
	using System;
	using System.Diagnostics.CodeAnalysis;
	using System.Text;

	/// <summary>
	/// Represents a bacnet_date structure.
	/// </summary>
	public struct BACnetDate
	{
		/// <summary>
		/// Indicates that the format of the date should use a four-digit year. In other words, the
		/// year is not an offset from 1900.
		/// </summary>
		public const string FourDigitYearOption = "yyyy";

		/// <summary>
		/// Each part is one byte, and 0xFF in any part means that part is not specified.
		/// </summary>
		private readonly byte year;             // since 1900 or NOT CONFIGURED (0xFF)
		private readonly byte month;            // 1=Jan or 0xFF for NOT CONFIGURED
		private readonly byte dayOfMonth;       // 1-31 or 0xFF for NOT CONFIGURED
		private readonly byte dayOfWeek;        // 1=Monday-7=Sunday or 0xFF for NOT CONFIGURED

		private const char Seperator = '.';
		private const string UnspecifiedChar = "*";

		private const byte UnspecifiedByte = 0xFF;  // Could be used to indicate a different, more general, date

		private const int YearOffset = 1900;  // Add to Year to get actual year

		/// <summary>
		/// Gets the year. The year is an offset from the year 1900.
		/// </summary>
		public byte Year
		{
			get
			{
				return this.year;
			}
		}

		/// <summary>
		/// Gets the month.
		/// </summary>
		public byte Month
		{
			get
			{
				return this.month;
			}
		}

		/// <summary>
		/// Gets the day of month.
		/// </summary>
		public byte DayOfMonth
		{
			get
			{
				return this.dayOfMonth;
			}
		}

		/// <summary>
		/// Gets the day of week.
		/// </summary>
		public byte DayOfWeek
		{
			get
			{
				return this.dayOfWeek;
			}
		}

		/// <summary>
		/// Gets the actual year.
		/// </summary>
		/// <remarks>
		/// There is an offset from the year 1900 to the years in this class. This means that
		/// BACnetDate requires one byte instead of two to represent the year. So, when dealing with the
		/// Year, ActualYear is usually more appropriate.
		/// </remarks>
		public int ActualYear
		{
			get
			{
				if (this.Year == UnspecifiedByte)
				{
					return -1;
				}

				// The stored byte is an offset from 1900. For example 98 gives 1998 and 124 gives
				// 2024. The range is 1900 to 2154, and 0xFF gives -1.
				return this.Year + YearOffset;
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetDate" /> struct.
		/// </summary>
		/// <param name="year">The year.</param>
		/// <param name="month">The month.</param>
		/// <param name="dayOfMonth">The day of month.</param>
		/// <param name="dayOfWeek">The day of week.</param>
		public BACnetDate(byte year, byte month, byte dayOfMonth, byte dayOfWeek)
		{
			this.year = year;
			this.month = month;
			this.dayOfMonth = dayOfMonth;
			this.dayOfWeek = dayOfWeek;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetDate" /> struct.
		/// </summary>
		/// <param name="dt">The datetime.</param>
		public BACnetDate(DateTime dt)
		{
			// Convert.ToByte throws OverflowException for years before 1900 or after 2155.
			this.year = Convert.ToByte(dt.Year - YearOffset);
			this.month = Convert.ToByte(dt.Month);
			this.dayOfMonth = Convert.ToByte(dt.Day);
			this.dayOfWeek = Convert.ToByte(dt.DayOfWeek);
			// DayOfWeek numbers Sunday as 0, but this struct numbers Monday=1 through Sunday=7, so
			// Sunday is remapped to 7.
			if (this.dayOfWeek == 0)
			{
				this.dayOfWeek = 7;
			}
		}

		/// <summary>
		/// Converts the value to a string. The format is: year.month.day.weekday Eg.: 98.11.26.4
		/// </summary>
		/// <returns>The string value of the date.</returns>
		public override string ToString()
		{
			return ToString(null);
		}

		/// <summary>
		/// Converts the value to a string. The format is: year.month.day.weekday Eg.: 98.11.26.4 or
		/// 1998.11.26.4 using the <see cref="FourDigitYearOption" />.
		/// </summary>
		/// <param name="formatOptions">One of the valid formatting options.</param>
		/// <returns>The string value of the date.</returns>
		public string ToString(string formatOptions)
		{
			var result = new StringBuilder();
			// An unspecified year always prints as "*", even when the four-digit option is given.
			if (formatOptions == FourDigitYearOption && this.Year != UnspecifiedByte)
			{
				result.Append(this.ActualYear);
			}
			else
			{
				// Without the option, the raw offset is printed. For example 2024 prints as "124".
				AppendByte(result, this.Year);
			}

			result.Append(Seperator);

			AppendByte(result, this.Month);

			result.Append(Seperator);

			AppendByte(result, this.DayOfMonth);

			result.Append(Seperator);

			AppendByte(result, this.DayOfWeek);
			return result.ToString();
		}

		private static void AppendByte(StringBuilder bldr, byte val)
		{
			// 0xFF prints as "*" so that the output parses back through TryParseByte.
			if (val == UnspecifiedByte)
			{
				bldr.Append(UnspecifiedChar);
			}
			else
			{
				bldr.Append(val);
			}
		}

		/// <summary>
		/// Parses the specified value.
		/// </summary>
		/// <param name="value">The string representation of a date.</param>
		/// <returns>A date.</returns>
		public static BACnetDate Parse(string value)
		{
			if (value == null)
			{
				throw new ArgumentNullException(nameof(value));
			}

			BACnetDate result;
			if (!TryParse(value, out result))
			{
				throw new FormatException(string.Format("Could not parse '{0}' as BACnetDate", value));
			}

			return result;
		}

		/// <summary>
		/// Parses the specified value.
		/// </summary>
		/// <param name="value">The string representation of a date.</param>
		/// <param name="formatOptions">Formatting options.</param>
		/// <returns>A date.</returns>
		public static BACnetDate Parse(string value, string formatOptions)
		{
			if (value == null)
			{
				throw new ArgumentNullException(nameof(value));
			}

			BACnetDate result;
			if (!TryParse(value, formatOptions, out result))
			{
				throw new FormatException(string.Format("Could not parse '{0}' as BACnetDate", value));
			}

			return result;
		}

		/// <summary>
		/// Tries the parse.
		/// </summary>
		/// <param name="value">The string value of a date.</param>
		/// <param name="result">The resulting date.</param>
		/// <returns>T/F.</returns>
		public static bool TryParse(string value, out BACnetDate result)
		{
			return TryParse(value, null, out result);
		}

		/// <summary>
		/// Tries the parse.
		/// </summary>
		/// <param name="value">The string value of a date.</param>
		/// <param name="formatOptions">The format options.</param>
		/// <param name="result">The resulting date.</param>
		/// <returns>T/F.</returns>
		public static bool TryParse(string value, string formatOptions, out BACnetDate result)
		{
			// On failure, the result is all zeros, not Unspecified.
			result = Default;
			byte year, month, day, dayOfWeek;
			if (string.IsNullOrEmpty(value))
			{
				return false;
			}

			var parts = value.Split(Seperator);

			// Exactly four dot-separated parts are required: year, month, day and weekday.
			if (parts.Length != 4)
			{
				return false;
			}

			// With the four-digit option, "2024" gives 124. "*" still means unspecified through
			// the byte path below.
			if (formatOptions == FourDigitYearOption && parts[0] != UnspecifiedChar)
			{
				ushort fourDigitYear;

				if (!StringValue.TryParseToUInt16(parts[0], out fourDigitYear))
				{
					return false;
				}

				// The subtraction is not range checked. A year below 1900 or above 2155 wraps into
				// some other byte value instead of failing.
				year = (byte)(fourDigitYear - YearOffset);
			}
			else
			{
				if (!TryParseByte(parts[0], out year))
				{
					return false;
				}
			}

			if (!TryParseByte(parts[1], out month))
			{
				return false;
			}

			if (!TryParseByte(parts[2], out day))
			{
				return false;
			}

			if (!TryParseByte(parts[3], out dayOfWeek))
			{
				return false;
			}

			// No calendar check is done. Any byte values, such as month 13, are accepted as long
			// as they parse.
			result = new BACnetDate(year, month, day, dayOfWeek);

			return true;
		}

		private static bool TryParseByte(string val, out byte result)
		{
			// "*" maps to 0xFF, the same marker that AppendByte writes, so formatting and parsing
			// round-trip.
			if (val == UnspecifiedChar)
			{
				result = UnspecifiedByte;
				return true;
			}

			return StringValue.TryParseToByte(val, out result);
		}

		/// <summary>
		/// Gets today's BACnetDate without a time.
		/// </summary>
		public static BACnetDate Today
		{
			get
			{
				// This uses local time. Time-of-day is dropped because the struct keeps only date
				// parts.
				return new BACnetDate(DateTime.Now);
			}
		}

		private static readonly BACnetDate Default = new BACnetDate(0, 0, 0, 0);

		/// <summary>
		/// Returns a date whose parts are all unspecified.
		/// </summary>
		public static readonly BACnetDate Unspecified = new BACnetDate(0xff, 0xff, 0xff, 0xff);
	}
}
