namespace SolreTra.Garvevex
{
	using System;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents the value of a string that can be valid.
	/// </summary>
	public static class StringValue
	{
		/// <summary>
		/// See if the value is parsable to an UInt16.
		/// </summary>
		/// <param name="value">As a string.</param>
		/// <returns>T/F.</returns>
		public static bool IsParsableToUInt16(string value)
		{
			// Only the success flag is wanted here, so the parsed value is discarded.
			ushort doNotCare;
			return TryParseToUInt16(value, out doNotCare);
		}

		/// <summary>
		/// Tries to parse a string to UInt16.
		/// </summary>
		/// <param name="val">     The value.</param>
		/// <param name="result">  The result.</param>
		/// <returns>T/F.</returns>
		public static bool TryParseToUInt16(string val, out ushort result)
		{
			// This uses the current culture's number format. Null, empty, negative and
			// out-of-range text all return false and set the result to 0.
			return ushort.TryParse(val, out result);
		}

		/// <summary>
		/// Tries to parse a string to UInt32.
		/// </summary>
		/// <param name="val">     The value.</param>
		/// <param name="result">  The result.</param>
		/// <returns>T/F.</returns>
		public static bool TryParseToUInt32(string val, out uint result)
		{
			return uint.TryParse(val, out result);
		}

		/// <summary>
		/// Tries to parse a string to Byte.
		/// </summary>
		/// <param name="value">    The value.</param>
		/// <param name="result"> The value as a byte.</param>
		/// <returns>T/F.</returns>
		public static bool TryParseToByte(string value, out byte result)
		{
			return byte.TryParse(value, out result);
		}
	}
}
