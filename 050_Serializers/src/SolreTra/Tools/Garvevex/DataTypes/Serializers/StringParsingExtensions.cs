using System;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Extensions;
namespace SolreTra.Tools.Garvevex.DataTypes.Serializers {
	/// <summary>
	/// 	Provides extensions to the <see cref="string"/> class to provide parsing functionality.
	/// </summary>
	public static class StringParsingExtensions {
		/// <summary>
		/// 	A separator for BACoids, defined once for efficiency. 
		/// </summary>
		private static readonly char[] ColonSeparator = new[] { ':' };

		/// <summary>
		/// 	Converts this <paramref name="s"/> into an <see cref="BACoid"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="BACoid"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="BACoid"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static BACoid ToBACoid(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			// The count of 2 splits only at the first colon, so any further colons stay in the
			// instance part. "8:1:2" gives "8" and "1:2", and the instance parse then fails. A
			// string with no colon yields one part and is rejected.
			var stringParts = s.Split(ColonSeparator, 2);
			if (stringParts.Length != 2) {
				throw new FormatException("The input string must have 2 parts delimited by a colon.");
			}
			ClassId classId;
			// The class must fit in 10 bits, so 1023 = 2^10 - 1 is the largest accepted value.
			// Values above it are rejected even when ClassId itself parses them.
			if (!ClassId.TryParse(stringParts[0], out classId) || (int)classId > 1023) {
				throw new FormatException("Unable to parse the class as an int from [0-1023]: " + stringParts[0] + ".");
			}
			int instance;
			// The instance must fit in 22 bits, so 4194303 = 2^22 - 1 is the largest allowed
			// value, and negatives are rejected. Parsing as int first means text past the int
			// range fails here instead of overflowing.
			if (!stringParts[1].TryToInt32(out instance) || instance < 0 || instance > 4194303) {
				throw new FormatException(
					"Unable to parse the instance as an int from [0-4194303]: " + stringParts[1] + "."
				);
			}
			return new BACoid(classId, instance);
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into an <see cref="BitString"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="BitString"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="BitString"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static BitString ToBitString(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			// Split never returns zero parts, not even for an empty string, so in practice only a
			// single part or two parts reach the code below. With the count of 2, any colon after
			// the first stays in the bit characters and is rejected by the loop.
			var stringParts = s.Split(ColonSeparator, 2);
			if (stringParts.Length < 1 || stringParts.Length > 2) {
				throw new FormatException("The input string must either have 2 parts delimited by a colon or a single part.");
			}
			// Without a set prefix the bit string carries a null set rather than a default one.
			EnumSetId? enumSet = null;
			string strValues;
			if (stringParts.Length == 2) {
				EnumSetId outId;
				if (!EnumSetId.TryParse(stringParts[0], out outId)) {
					throw new FormatException("Unable to parse the set as an EnumSetId: " + stringParts[0] + ".");
				}
				enumSet = outId;
				strValues = stringParts[1];
			}
			else {
				strValues = stringParts[0];
			}
			// There is one bool per character, in text order, so "101" gives true, false, true. An
			// empty value part gives a bit string of length zero.
			var boolValues = new bool[strValues.Length];
			for (int i = 0; i < strValues.Length; ++i) {
				char c = strValues[i];
				if (c == '0' || c == '1') {
					boolValues[i] = c == '1';
				}
				else {
					// Any character other than '0' or '1' fails the whole string, including
					// whitespace and a second colon.
					throw new FormatException(string.Format("Bit strings may only contain '0' and '1', found '{0}'.", c));
				}
			}
			return new BitString(enumSet, boolValues);
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into an <see cref="SolreTra.Tools.Garvevex.DataTypes.Boolean"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.Boolean"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="SolreTra.Tools.Garvevex.DataTypes.Boolean"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static Boolean ToBoolean(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			// Delegates to the bool parser in the extensions namespace with the throw option.
			// Which text forms count as true or false is decided there.
			return s.ToBoolean(ParseFailureHandlingOptions.ThrowException) ? Boolean.True : Boolean.False;
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into an <see cref="SolreTra.Tools.Garvevex.DataTypes.Boolean"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.Boolean"/>.
		/// </param>
		/// <param name="defaultValue">
		/// 	The default value returned if the conversion fails.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="SolreTra.Tools.Garvevex.DataTypes.Boolean"/>.
		/// </returns>
		public static Boolean ToBoolean(this string s, bool defaultValue) {
			// Never throws on bad text; the fallback bool is mapped to the matching Boolean
			// instead.
			return (s.TryToBoolean(out bool value) ? value : defaultValue) ? Boolean.True : Boolean.False;
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="Date"/>.
		/// </summary>
		/// <param name="s">
		/// 	The string that represents the <see cref="Date"/>.
		/// </param>
		/// <returns>
		/// 	The converted string, as a <see cref="Date"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s" /> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted
		/// </exception>
		public static Date ToDate(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			int year = 0;
			var yearSet = false;
			byte month = 0;
			var monthSet = false;
			byte day = 0;
			var daySet = false;
			byte dayOfWeek = 0;
			var dayOfWeekSet = false;
			// Exactly four period-separated fields are required: year, month, day and day of week.
			// Each field may be "*", which leaves that field null in the Date. An empty field is
			// not "*" and fails to parse.
			var stringParts = s.Split('.');
			if (stringParts.Length != 4) {
				throw new FormatException("The input string must have 4 parts delimited by a period.");
			}
			// Parse the year: "yyyy & *",
			if (stringParts[0] != "*") {
				if (!stringParts[0].TryToInt32(out year)) {
					throw new FormatException("Unable to parse the year as a byte: " + stringParts[0] + ".");
				}
				// Years are limited to 1900 through 2155, that is 1900 + 255, the span of a
				// one-byte year offset. For example 1899 and 2156 are rejected.
				if (year < 1900 || year > 2155) {
					throw new FormatException("Year must be '*' or in the range 1900 to 2155. Found " + year.AsString() + ".");
				}
				yearSet = true;
			}
			// Parse the month: "MM & *",
			if (stringParts[1] != "*") {
				// Month, day and day of week are only bounded by the byte range 0-255 at this
				// point; text above 255 fails the parse.
				if (!stringParts[1].TryToByte(out month)) {
					throw new FormatException("Unable to parse the month as a byte: " + stringParts[1] + ".");
				}
				monthSet = true;
			}
			// Parse the day: "dd & *",
			if (stringParts[2] != "*") {
				if (!stringParts[2].TryToByte(out day)) {
					throw new FormatException("Unable to parse the day as a byte: " + stringParts[2] + ".");
				}
				daySet = true;
			}
			// Parse the day of week: "1=Monday to 7=Sunday, other = unspecified"
			if (stringParts[3] != "*") {
				if (!stringParts[3].TryToByte(out dayOfWeek)) {
					throw new FormatException("Unable to parse the day of week as a byte: " + stringParts[3] + ".");
				}
				dayOfWeekSet = true;
			}
			// The set flags turn each "*" field into null, so a wildcard stays distinct from a
			// parsed zero.
			int? p1 = !yearSet ? null : (int?)year;
			byte? p2 = !monthSet ? null : (byte?)month;
			byte? p3 = !daySet ? null : (byte?)day;
			byte? p4 = !dayOfWeekSet ? null : (byte?)dayOfWeek;
			return new Date(p1, (Month)(p2 ?? 0xFF), (Day)(p3 ?? 0xFF), (DayOfWeek)(p4 ?? 0xFF));
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="SolreTra.Tools.Garvevex.DataTypes.Double"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.Double"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="SolreTra.Tools.Garvevex.DataTypes.Double"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static Double ToDouble(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			return new Double(s.ToDouble(ParseFailureHandlingOptions.ThrowException));
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into an <see cref="EnumMember"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="EnumMember"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="EnumMember"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static EnumMember ToEnumMember(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			// Only the first colon separates the set from the member, so "3:1:2" leaves "1:2" as
			// the member text, which then fails to parse.
			var stringParts = s.Split(ColonSeparator, 2);
			if (stringParts.Length < 1 || stringParts.Length > 2) {
				throw new FormatException("The input string must either have 2 parts delimited by a colon or a single part.");
			}
			EnumSetId? enumSet = null;
			uint enumMember;
			if (stringParts.Length == 1) {
				// With no colon the whole string is the member number and the set stays null.
				if (!s.TryToUInt32(out enumMember)) {
					throw new FormatException("Unable to parse the enum: " + s + ".");
				}
			}
			else {
				EnumSetId outId;
				if (!EnumSetId.TryParse(stringParts[0], out outId)) {
					throw new FormatException("Unable to parse the set as an EnumSetId: " + stringParts[0] + ".");
				}
				enumSet = outId;
				if (!stringParts[1].TryToUInt32(out enumMember)) {
					throw new FormatException("Unable to parse the member as an uint: " + stringParts[1] + ".");
				}
			}
			return new EnumMember(enumSet, enumMember);
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="SolreTra.Tools.Garvevex.DataTypes.Float"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.Float"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="SolreTra.Tools.Garvevex.DataTypes.Float"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static Float ToFloat(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			return new Float(s.ToFloat(ParseFailureHandlingOptions.ThrowException));
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="Long"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="Long"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="Long"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static Long ToLong(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			// Long is built from a 32-bit int, so text outside the int range throws.
			return new Long(s.ToInt32(ParseFailureHandlingOptions.ThrowException));
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into an <see cref="OId"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="OId"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="OId"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static OId ToOId(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			ushort oid;
			// OId values are unsigned 16-bit, so only 0 through 65535 are accepted.
			if (!s.TryToUInt16(out oid)) {
				throw new FormatException("Unable to parse the object identifier: " + s + ".");
			}
			return new OId(oid);
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into an <see cref="SolreTra.Tools.Garvevex.DataTypes.OctetString"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.OctetString"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="SolreTra.Tools.Garvevex.DataTypes.OctetString"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static OctetString ToOctetString(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			// Every byte takes exactly two hex characters, so an odd length cannot be split into
			// whole bytes. The empty string passes this check and yields an empty octet string.
			if (s.Length % 2 != 0) {
				throw new FormatException("'" + s + "' has an odd number of characters.");
			}
			// The capacity is the final byte count, because each pair of characters adds exactly
			// one byte.
			var bytes = new List<byte>(s.Length / 2);
			for (int i = 0; i < s.Length; i += 2) {
				int n1, n2;
				n1 = ParseDigit(s[i]);
				n2 = ParseDigit(s[i + 1]);
				// The first character of each pair is the high nibble and the second the low one.
				// For example "1F" gives (1 << 4) + 15 = 31, and "ff" gives 255. The sum never
				// exceeds 255, so the byte cast never drops bits.
				bytes.Add((byte)((n1 << 4) + n2));
			}
			return new OctetString(bytes);
			// Local hex-digit parser used only by ToOctetString. It throws instead of returning
			// false, so the first bad character ends the whole conversion with a FormatException
			// naming that character.
			int ParseDigit(char c) {
				if (c >= '0' && c <= '9') {
					return c - '0';
				}
				if (c >= 'a' && c <= 'f') {
					return c - 'a' + 10;
				}
				if (c >= 'A' && c <= 'F') { // Uppercase
					return c - 'A' + 10;
				}
				throw new FormatException(string.Format("'{0}' is not a valid octet string character.", c));
			}
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="Short"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="Short"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="Short"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static Short ToShort(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			return new Short(s.ToInt16(ParseFailureHandlingOptions.ThrowException));
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="Time"/>.
		/// </summary>
		/// <param name="s">
		/// 	The string that represents the <see cref="Time"/>.
		/// </param>
		/// <returns>
		/// 	The converted string, as a <see cref="Time"/>.
		/// </returns>
		public static Time ToTime(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			byte hours = 0;
			var hoursSet = false;
			byte minutes = 0;
			var minutesSet = false;
			byte seconds = 0;
			var secondsSet = false;
			byte hundredths = 0;
			var hundredthsSet = false;
			// Exactly four period-separated fields are required: hours, minutes, seconds and
			// hundredths. A "*" field becomes null in the Time.
			var parts = s.Split(new[] { '.' });
			if (parts.Length != 4) {
				throw new FormatException("The input string must have 4 parts delimited by a period.");
			}
			// Parse the hours.
			if (parts[0] != "*") {
				if (!parts[0].TryToByte(out hours)) {
					throw new FormatException("Unable to parse the hours as a byte: " + parts[0] + ".");
				}
				hoursSet = true;
			}
			// Parse the minutes.
			if (parts[1] != "*") {
				if (!parts[1].TryToByte(out minutes)) {
					throw new FormatException("Unable to parse the minutes as a byte: " + parts[1] + ".");
				}
				minutesSet = true;
			}
			// Parse the seconds.
			if (parts[2] != "*") {
				if (!parts[2].TryToByte(out seconds)) {
					throw new FormatException("Unable to parse the seconds as a byte: " + parts[2] + ".");
				}
				secondsSet = true;
			}
			// Parse the hundredths of seconds.
			if (parts[3] != "*") {
				if (!parts[3].TryToByte(out hundredths)) {
					throw new FormatException("Unable to parse the hundredths of seconds as a byte: " + parts[3] + ".");
				}
				hundredthsSet = true;
			}
			// As in ToDate, the set flags keep wildcard fields null and distinct from a parsed
			// zero.
			byte? p1 = !hoursSet ? null : (byte?)hours;
			byte? p2 = !minutesSet ? null : (byte?)minutes;
			byte? p3 = !secondsSet ? null : (byte?)seconds;
			byte? p4 = !hundredthsSet ? null : (byte?)hundredths;
			return new Time(p1, p2, p3, p4);
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedByte"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedByte"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedByte"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static UnsignedByte ToUnsignedByte(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			// UnsignedByte accepts 0 through 255, UnsignedShort 0 through 65535 and UnsignedLong 0
			// through 4294967295. Text outside these ranges throws.
			return new UnsignedByte(s.ToByte(ParseFailureHandlingOptions.ThrowException));
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="UnsignedLong"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="UnsignedLong"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="UnsignedLong"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static UnsignedLong ToUnsignedLong(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			return new UnsignedLong(s.ToUInt32(ParseFailureHandlingOptions.ThrowException));
		}

		/// <summary>
		/// 	Converts this <paramref name="s"/> into a <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedShort"/>.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedShort"/>.
		/// </param>
		/// <returns>
		/// 	The converted <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedShort"/>.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// 	Thrown if the <paramref name="s"/> is null.
		/// </exception>
		/// <exception cref="System.FormatException">
		/// 	Thrown if the input cannot be converted.
		/// </exception>
		public static UnsignedShort ToUnsignedShort(this string s) {
			if (s == null) {
				throw new ArgumentNullException("s", "The input string cannot be null.");
			}
			return new UnsignedShort(s.ToUInt16(ParseFailureHandlingOptions.ThrowException));
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into an <see cref="BACoid"/>. Returns true if the input could 
		/// 	be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The string to convert.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToBACoid(this string s, out BACoid result) {
			// result is set to null before any exit, so every false return leaves it null.
			result = null;
			if (s == null) {
				return false;
			}
			// Applies the same one-colon split and range limits as ToBACoid, but returns false
			// instead of throwing.
			var stringParts = s.Split(new[] { ':' }, 2);
			if (stringParts.Length != 2) {
				return false;
			}
			ClassId classId;
			if (!ClassId.TryParse(stringParts[0], out classId) || (int)classId > 1023) {
				return false;
			}
			int instance;
			if (!stringParts[1].TryToInt32(out instance) || instance < 0 || instance > 4194303) {
				return false;
			}
			result = new BACoid(classId, instance);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into an <see cref="BitString"/>. Returns true if the input could 
		/// 	be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The string to convert.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToBitString(this string s, out BitString result) {
			result = null;
			if (s == null) {
				return false;
			}
			var stringParts = s.Split(ColonSeparator, 2);
			if (stringParts.Length < 1 || stringParts.Length > 2) {
				return false;
			}
			EnumSetId? enumSet = null;
			string strValues;
			if (stringParts.Length == 2) {
				EnumSetId outId;
				if (!EnumSetId.TryParse(stringParts[0], out outId)) {
					return false;
				}
				enumSet = outId;
				strValues = stringParts[1];
			}
			else {
				strValues = stringParts[0];
			}
			// Same rules as ToBitString: one bool per character, and a single bad character
			// returns false with result still null.
			var boolValues = new bool[strValues.Length];
			for (int i = 0; i < strValues.Length; ++i) {
				char c = strValues[i];
				if (c == '0' || c == '1') {
					boolValues[i] = c == '1';
				}
				else {
					return false;
				}
			}
			result = new BitString(enumSet, boolValues);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into a <see cref="SolreTra.Tools.Garvevex.DataTypes.Boolean"/>. Returns true if the input could 
		/// 	be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.Boolean"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is false.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToBoolean(this string s, out Boolean result) {
			// On failure result stays default(Boolean), whatever that struct or reference default
			// is. Null input is handled by the inner bool parser, not here.
			result = default(Boolean);
			bool tryToBoolean;
			if (!s.TryToBoolean(out tryToBoolean)) {
				return false;
			}
			result = tryToBoolean ? Boolean.True : Boolean.False;
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into a <see cref="Date"/>. Returns true if the input could 
		/// 	be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="Date"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds. If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToDate(this string s, out Date result) {
			result = null;
			if (s == null) {
				return false;
			}
			// Same field rules as ToDate, including "*" wildcards and the 1900-2155 year range,
			// but every failure returns false.
			int year = 0;
			var yearSet = false;
			byte month = 0;
			var monthSet = false;
			byte day = 0;
			var daySet = false;
			byte dayOfWeek = 0;
			var dayOfWeekSet = false;
			var stringParts = s.Split('.');
			if (stringParts.Length != 4) {
				return false;
			}
			// Parse the year: "yyyy & *",
			if (stringParts[0] != "*") {
				if (!stringParts[0].TryToInt32(out year)) {
					return false;
				}
				if (year < 1900 || year > 2155) {
					return false;
				}
				yearSet = true;
			}
			// Parse the month: "MM & *",
			if (stringParts[1] != "*") {
				if (!stringParts[1].TryToByte(out month)) {
					return false;
				}
				monthSet = true;
			}
			// Parse the day: "dd & *",
			if (stringParts[2] != "*") {
				if (!stringParts[2].TryToByte(out day)) {
					return false;
				}
				daySet = true;
			}
			// Parse the day of week: "1=Monday to 7=Sunday, other = unspecified"
			if (stringParts[3] != "*") {
				if (!stringParts[3].TryToByte(out dayOfWeek)) {
					return false;
				}
				dayOfWeekSet = true;
			}
			int? p1 = !yearSet ? null : (int?)year;
			byte? p2 = !monthSet ? null : (byte?)month;
			byte? p3 = !daySet ? null : (byte?)day;
			byte? p4 = !dayOfWeekSet ? null : (byte?)dayOfWeek;
			result = new Date(p1, (Month)(p2 ?? 0xFF), (Day)(p3 ?? 0xFF), (DayOfWeek)(p4 ?? 0xFF));
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into a <see cref="SolreTra.Tools.Garvevex.DataTypes.Double"/>. 
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.Double"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToDouble(this string s, out Double result) {
			result = default(Double);
			double tryToDouble;
			if (!s.TryToDouble(out tryToDouble)) {
				return false;
			}
			result = new Double(tryToDouble);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into an <see cref="EnumMember"/>. 
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="EnumMember"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToEnumMember(this string s, out EnumMember result) {
			// Mirrors ToEnumMember. With one part the member is parsed from that part, and the set
			// stays null.
			result = default(EnumMember);
			if (s == null) {
				return false;
			}
			var stringParts = s.Split(ColonSeparator, 2);
			if (stringParts.Length < 1 || stringParts.Length > 2) {
				return false;
			}
			EnumSetId? enumSet = null;
			uint enumMember;
			if (stringParts.Length == 1) {
				if (!stringParts[0].TryToUInt32(out enumMember)) {
					return false;
				}
			}
			else {
				EnumSetId outId;
				if (!EnumSetId.TryParse(stringParts[0], out outId)) {
					return false;
				}
				enumSet = outId;
				if (!stringParts[1].TryToUInt32(out enumMember)) {
					return false;
				}
			}
			result = new EnumMember(enumSet, enumMember);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into a <see cref="SolreTra.Tools.Garvevex.DataTypes.Float"/>. 
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.Float"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToFloat(this string s, out Float result) {
			result = default(Float);
			float tryToFloat;
			if (!s.TryToFloat(out tryToFloat)) {
				return false;
			}
			result = new Float(tryToFloat);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into a <see cref="Long"/>. 
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="Long"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input can be converted, false otherwise.
		/// </returns>
		public static bool TryToLong(this string s, out Long result) {
			result = default(Long);
			int i;
			// No null check is made here; the int parser decides the outcome for null.
			if (!s.TryToInt32(out i)) {
				return false;
			}
			result = new Long(i);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into an <see cref="OId"/>. 
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="OId"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToOId(this string s, out OId result) {
			result = default(OId);
			ushort oid;
			if (!s.TryToUInt16(out oid)) {
				return false;
			}
			result = new OId(oid);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into an <see cref="SolreTra.Tools.Garvevex.DataTypes.OctetString"/>. 
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.OctetString"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds. If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToOctetString(this string s, out OctetString result) {
			result = null;
			if (s == null) {
				return false;
			}
			if (s.Length % 2 != 0) {
				return false;
			}
			// The capacity is one byte per pair of characters. An empty string returns true with
			// an empty octet string.
			var bytes = new List<byte>(s.Length / 2);
			for (var i = 0; i < s.Length; i += 2) {
				int n1, n2;
				// Both digits of the pair must be valid hex. Because && short-circuits, the second
				// digit is not parsed when the first fails. n2 is only read once both calls have
				// succeeded.
				if (TryParseHexDigit(s[i], out n1) && TryParseHexDigit(s[i + 1], out n2)) {
					bytes.Add((byte)((n1 << 4) + n2));
				}
				else {
					return false;
				}
			}
			result = new OctetString(bytes);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into a <see cref="Short"/>. 
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="Short"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToShort(this string s, out Short result) {
			result = default(Short);
			short tryToInt16;
			if (!s.TryToInt16(out tryToInt16)) {
				return false;
			}
			result = new Short(tryToInt16);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into a <see cref="Time"/>. 
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="Time"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds. If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToTime(this string s, out Time result) {
			result = null;
			if (s == null) {
				return false;
			}
			// Same rules as ToTime, four fields with "*" wildcards, but every failure returns
			// false and leaves result null.
			byte hours = 0;
			var hoursSet = false;
			byte minutes = 0;
			var minutesSet = false;
			byte seconds = 0;
			var secondsSet = false;
			byte hundredths = 0;
			var hundredthsSet = false;
			var parts = s.Split(new[] { '.' });
			if (parts.Length != 4) {
				return false;
			}
			// Parse the hours.
			if (parts[0] != "*") {
				if (!parts[0].TryToByte(out hours)) {
					return false;
				}
				hoursSet = true;
			}
			// Parse the minutes.
			if (parts[1] != "*") {
				if (!parts[1].TryToByte(out minutes)) {
					return false;
				}
				minutesSet = true;
			}
			// Parse the seconds.
			if (parts[2] != "*") {
				if (!parts[2].TryToByte(out seconds)) {
					return false;
				}
				secondsSet = true;
			}
			// Parse the hundredths of seconds.
			if (parts[3] != "*") {
				if (!parts[3].TryToByte(out hundredths)) {
					return false;
				}
				hundredthsSet = true;
			}
			byte? p1 = !hoursSet ? null : (byte?)hours;
			byte? p2 = !minutesSet ? null : (byte?)minutes;
			byte? p3 = !secondsSet ? null : (byte?)seconds;
			byte? p4 = !hundredthsSet ? null : (byte?)hundredths;
			result = new Time(p1, p2, p3, p4);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into an <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedByte"/>.
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedByte"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToUnsignedByte(this string s, out UnsignedByte result) {
			result = default(UnsignedByte);
			byte tryToByte;
			if (!s.TryToByte(out tryToByte)) {
				return false;
			}
			result = new UnsignedByte(tryToByte);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into an <see cref="UnsignedLong"/>.
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="UnsignedLong"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToUnsignedLong(this string s, out UnsignedLong result) {
			result = default(UnsignedLong);
			uint uint32;
			if (!s.TryToUInt32(out uint32)) {
				return false;
			}
			result = new UnsignedLong(uint32);
			return true;
		}

		/// <summary>
		/// 	Attempts to convert this <paramref name="s"/> into an <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedShort"/>.
		/// 	Returns true if the input could be converted, false otherwise.
		/// </summary>
		/// <param name="s">
		/// 	The <see cref="string"/> representing the <see cref="SolreTra.Tools.Garvevex.DataTypes.UnsignedShort"/>.
		/// </param>
		/// <param name="result">
		/// 	The result containing the converted value if the method succeeds.  If the method fails, this value is null.
		/// </param>
		/// <returns>
		/// 	True if the input could be converted, false otherwise.
		/// </returns>
		public static bool TryToUnsignedShort(this string s, out UnsignedShort result) {
			result = default(UnsignedShort);
			ushort uint16;
			if (!s.TryToUInt16(out uint16)) {
				return false;
			}
			result = new UnsignedShort(uint16);
			return true;
		}

		/// <summary>
		/// Maps one hex character, 0-9, a-f or A-F, to its value 0-15. On success the value is
		/// never negative. On failure digit is set to -1 and false is returned, so callers must
		/// check the result before using digit.
		/// </summary>
		internal static bool TryParseHexDigit(char c, out int digit) {
			if (c >= '0' && c <= '9') {
				digit = c - '0';
				return true;
			}
			if (c >= 'a' && c <= 'f') {
				digit = c - 'a' + 10;
				return true;
			}
			// Uppercase
			if (c >= 'A' && c <= 'F') {
				digit = c - 'A' + 10;
				return true;
			}
			// Error
			digit = -1;
			return false;
		}
	}
}
