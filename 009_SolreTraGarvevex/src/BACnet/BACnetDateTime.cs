namespace SolreTra.Garvevex.BACnet
{
	using System;

	/// <summary>
	/// Provides helper methods to convert the BACnet's data and time members into a .NET DateTime
	/// structure.
	/// </summary>
	public static class BACnetDateTime
	{
		private const byte Unspecified = 0xFF;  // Could be used to indicate a different, more
												// general, date or time

		/// <summary>
		/// Converts to a 'System.DateTime'.
		/// </summary>
		/// <remarks>
		/// Returns false if a part of the date or time is 'Unspecified (0xFF)' or the DateTime could
		/// not be created; otherwise true.
		/// </remarks>
		public static bool TryConvertToDateTime( BACnetDate date, BACnetTime time, out DateTime dateTime)
		{
			dateTime = DateTime.MinValue;

			// Any unspecified field except the day of week makes the conversion fail. The day of
			// week is ignored entirely.
			if (date.Year == Unspecified ||
				date.Month == Unspecified ||
				date.DayOfMonth == Unspecified ||
				time.Hour == Unspecified ||
				time.Minute == Unspecified ||
				time.Second == Unspecified)
			{
				return false;
			}

			int millisec;

			// Hundredths above 99, including 0xFF, are treated as 0 ms instead of failing.
			if (time.Hundredth > 99)
			{
				millisec = 0;
			}
			else
			{
				millisec = time.Hundredth * 10;  //convert from hundredths to milliseconds, e.g: 50 => 500 (ms)
			}
			try
			{
			// The year is the stored offset plus 1900. Calendar-invalid values, such as day 31 in
			// February, throw, and the catch turns that into a false result.
			dateTime = new System.DateTime(date.Year + 1900,
											date.Month,
											date.DayOfMonth,
											time.Hour,
											time.Minute,
											time.Second,
											millisec);
			}
			catch (Exception)
			{
				return false;
			}


			return true;
		}
	}
}
