using System;
using System.Globalization;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// Represents a date.
    /// </summary>
    public struct Date
    {
        /// <summary>
        /// Creates a new date.
        /// </summary>
        /// <param name="year">A year (1900-2154) or null to indicate any year.</param>
        /// <param name="month">A month (January = 1) or null to indicate any month.</param>
        /// <param name="day">A day in the month (start at 1) or null to indicate any day in the month.</param>
        /// <param name="dayOfWeek">A day of the week (Monday = 1, ..., Sunday = 7) or null to indicate any day of the week.</param>
        public Date(ushort? year, byte? month, byte? day, byte? dayOfWeek)
        {
            // The fields are set before validation so the sentinel checks below read the stored
            // values.
            this.Year = year;
            this.Month = month;
            this.Day = day;
            this.DayOfWeek = dayOfWeek;

            // Years must be 1900 to 2155 inclusive, and 2155 passes only to become "any year"
            // below. Month, day and day of week are not range checked, so 13 is kept as a month.
            if (year != null)
                Ensure.ArgumentRange<int>(nameof(year), (int)year, RangeExceptionStyle.Description, "null or greater than or equal to 1900", 1900, true, RangeExceptionStyle.Value, "2155", 2155, true);

            unchecked
            {
                // 2155 for the year and 255 for the other fields mean "any" and are stored as
                // null. So new Date(2155, 255, null, null) equals a fully wildcard date.
                if ((int?)Year == 2155)
                    this.Year = null;

                if ((int?)Month == 0x000000ff)
                    this.Month = null;

                if ((int?)Day == 0x000000ff)
                    this.Day = null;

                if ((int?)DayOfWeek == 0x000000ff)
                    this.DayOfWeek = null;
            }
        }

        /// <summary>
        /// The year (not offset from 1900) or null to indicate any year.
        /// </summary>
        public ushort? Year { get; private set; }

        /// <summary>
        /// The month (start at 1) or null to indicate any month.
        /// </summary>
        public byte? Month { get; private set; }

        /// <summary>
        /// The day in the month (start at 1) or null to indicate any day in the month.
        /// </summary>
        public byte? Day { get; private set; }

        /// <summary>
        /// The day of the week (Monday = 1, ..., Sunday = 7) or null to indicate any day of the week.
        /// </summary>
        public byte? DayOfWeek { get; private set; }

        /// <summary>
        /// Determines if the object is a date equal to this date.
        /// </summary>
        /// <param name="obj">An object.</param>
        /// <returns>True, if the object is a date equal to this one.  False, if otherwise.</returns>
        public override bool Equals(object obj)
        {
            unchecked
            {
                if (obj is Date)
                {
                    var date = (Date)obj;
                    // Comparing as int? makes null equal only to null. A wildcard never matches a
                    // concrete value here.
                    return (int?)(this.Year) == (int?)date.Year &&
                        (int?)(this.Month) == (int?)date.Month &&
                        (int?)(this.Day) == (int?)date.Day &&
                        (int?)(this.DayOfWeek) == (int?)date.DayOfWeek;
                }

                return false;
            }
        }

        /// <summary>
        /// Gets the hashcode for this date.
        /// </summary>
        /// <returns>The hashcode for this date.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                var h = 13;
                // A null field hashes as 0, so a wildcard adds only the multiplied running value.
                h += (h * 31) + this.Year.GetHashCode();
                h += (h * 31) + this.Month.GetHashCode();
                h += (h * 31) + this.Day.GetHashCode();
                h += (h * 31) + this.DayOfWeek.GetHashCode();
                return h;
            }
        }

        /// <summary>
        /// Determines if two dates are equal.
        /// </summary>
        /// <param name="a">A date.</param>
        /// <param name="b">Another date.</param>
        /// <returns>True, if the dates are equal.  False, if otherwise.</returns>
        public static bool operator ==(Date a, Date b)
        {
            return (int?)a.Year == (int?)b.Year &&
                (int?)a.Month == (int?)b.Month &&
                (int?)a.Day == (int?)b.Day &&
                (int?)a.DayOfWeek == (int?)b.DayOfWeek;
        }

        /// <summary>
        /// Determines if two dates are different.
        /// </summary>
        /// <param name="a">A date.</param>
        /// <param name="b">Another date.</param>
        /// <returns>True, if the dates are different.  False, if otherwise.</returns>
        public static bool operator !=(Date a, Date b)
        {
            return !(a == b);
        }

        /// <summary>
        /// A string representation of this date.
        /// </summary>
        /// <returns>A string representation of this date.</returns>
        public override string ToString()
        {
            // Fields are not padded: Date(null, 3, null, 1) gives "*.3.*.1", which Parse reads
            // back.
            return (Year == null ? "*" : Year.Value.ToString(CultureInfo.InvariantCulture)) + "." +
                (Month == null ? "*" : Month.Value.ToString(CultureInfo.InvariantCulture)) + "." +
                (Day == null ? "*" : Day.Value.ToString(CultureInfo.InvariantCulture)) + "." +
                (DayOfWeek == null ? "*" : DayOfWeek.Value.ToString(CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Parses out a date in the format YYYY.MM.DD.dd.
        /// </summary>
        /// <param name="date">The date string.</param>
        /// <returns>A date; or null if an empty string is provided.</returns>
        public static Date? Parse(string date)
        {
            // Blank or whitespace-only text gives null, not a wildcard date. Null input throws
            // NullReferenceException from Trim.
            if (date.Trim() == "")
                return null;

            ushort year = 0;
            var isYear = false;
            byte month = 0;
            var isMonth = false;
            byte day = 0;
            var isDay = false;
            byte dow = 0;
            var isDOW = false;

            // At least four dot-separated parts are required. Fewer throws
            // IndexOutOfRangeException, and extra parts are ignored.
            var components = date.Split('.');
            if (components[0] != "*")
            {
                // Parse failures throw a plain Exception. The constructor checks the year again,
                // so "1800.*.*.*" throws and "2155.*.*.*" becomes any year, like "*"; "255" in the
                // other fields also becomes null.
                if (!components[0].TryToUInt16(out year))
                    throw new System.Exception("Unable to parse the year in the given date.");

                isYear = true;
            }

            if (components[1] != "*")
            {
                if (!components[1].TryToByte(out month))
                    throw new System.Exception("Unable to parse the month in the given date.");

                isMonth = true;
            }

            if (components[2] != "*")
            {
                if (!components[2].TryToByte(out day))
                    throw new System.Exception("Unable to parse the day in the given date.");

                isDay = true;
            }

            if (components[3] != "*")
            {
                if (!components[3].TryToByte(out dow))
                    throw new System.Exception("Unable to parse the day of the week in the given date.");

                isDOW = true;
            }

            // A field given as "*" is passed as null, the wildcard.
            return new Date(isYear ? year : default(ushort?), isMonth ? month : default(byte?), isDay ? day : default(byte?), isDOW ? dow : default(byte?));
        }
    }
}
