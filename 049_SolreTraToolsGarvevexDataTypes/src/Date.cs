using System;
using System.Diagnostics.CodeAnalysis;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Garvevex Date data types can contain a specific point in time or a time period.
    /// Time period information is indicated using the value 255 in the appropriate field, indicating that the field is not specified or is "don't care.
    /// If the year field is set to 255, then the Date reflects a time period that repeats annually.
    /// For example, the 4th of July can be represented a Date{Year=255, Month=7, Day=4, DayOfWeek=255}.
    /// </summary>
    /// <remarks>
    /// <para>
    /// Applications may interpret some Date valuess (such as Date{255, 255, 255, 255}, Date{255, 255, 255, 7}) as either not specified, or date not set.
    /// </para>
    /// <para>
    /// Some Date values (such as March 35, 1995) are invalid dates, but it is still possible to create an object with any combination of valid and invalid field values.
    /// However, some collection methods may respond in unpredictable ways to these invalid objects.
    /// </para>
    /// </remarks>
    public class Date : IEquatableDataTypeValue<Date>
    {
        /// <inheritdoc/>
        public DataType Type => DataType.Date;

        /// <summary>
        /// Gets the year.
        /// </summary>
        public Int32? Year { get; }
        /// <summary>
        /// Gets the month.
        /// </summary>
        public Month Month { get; }
        /// <summary>
        /// Gets the day.
        /// </summary>
        public Day Day { get; }
        /// <summary>
        /// Gets the day of week.
        /// </summary>
        public DayOfWeek DayOfWeek { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Date" /> class.
        /// </summary>
        /// <param name="year">The year; or <c>null</c> to be unspecified..</param>
        /// <param name="month">The month.</param>
        /// <param name="day">The day.</param>
        /// <param name="dayOfWeek">The day of week.</param>
        public Date(Int32? year, Month month, Day day, DayOfWeek dayOfWeek)
        {
            // The accepted range 1900 to 2155 spans offsets 0 to 255 from 1900. Per the class
            // remarks, 255 means unspecified, which is why 2155 is turned into null below.
            if (year.HasValue && ((year.Value < 1900) || (year.Value > 2155)))
            {
                throw new ArgumentOutOfRangeException(nameof(year), "Year must be null or in the range 1900 to 2155. Found " + year.Value.AsString() + ".");
            }
            Year = year;
            Month = month;
            Day = day;
            DayOfWeek = dayOfWeek;

            // The year is normalized after assignment, so Date(2155, ...) and Date(null, ...) are
            // equal, hash alike and print the year as *. The Set* methods go through this
            // constructor too, so SetYear(2155) also yields a null year.
            if (Year == 2155)
            {
                Year = null;
            }
        }

        /// <summary>
        /// Returns a new instance with the specified year.
        /// </summary>
        /// <param name="year">The year.</param>
        /// <returns>A new instance with the specified year.</returns>
        public Date SetYear(Int32? year) => new Date(year, Month, Day, DayOfWeek);

        /// <summary>
        /// Returns a new instance with the specified month.
        /// </summary>
        /// <param name="month">The month.</param>
        /// <returns>A new instance with the specified month.</returns>
        public Date SetMonth(Month month) => new Date(Year, month, Day, DayOfWeek);

        /// <summary>
        /// Returns a new instance with the specified day.
        /// </summary>
        /// <param name="day">The day.</param>
        /// <returns>A new instance with the specified day.</returns>
        public Date SetDay(Day day) => new Date(Year, Month, day, DayOfWeek);

        /// <summary>
        /// Returns a new instance with the specified day of week.
        /// </summary>
        /// <param name="dayOfWeek">The day of week.</param>
        /// <returns>A new instance with the specified day of week.</returns>
        public Date SetDayOfWeek(DayOfWeek dayOfWeek) => new Date(Year, Month, Day, dayOfWeek);

        /// <summary>
        /// Whether this Date represents a specific point in time.
        /// </summary>
        [MemberNotNullWhen(true, nameof(Year))]
        public bool IsSpecificDate => Year.HasValue && (Month >= Month.January && Month <= Month.December) && (Day >= Day.Day1 && Day <= Day.Day31) && (DayOfWeek >= DayOfWeek.Monday && DayOfWeek <= DayOfWeek.Sunday);

        #region Object

        /// <inheritdoc/>
        public override bool Equals(Object? obj) => (this == obj) || ((obj is Date other) && (Year == other.Year) && (Month == other.Month) && (Day == other.Day) && (DayOfWeek == other.DayOfWeek));

        /// <inheritdoc/>
        public bool Equals(Date? other) => (this == other) || ((other != null) && (Year == other.Year) && (Month == other.Month) && (Day == other.Day) && (DayOfWeek == other.DayOfWeek));

        /// <inheritdoc/>
        public override Int32 GetHashCode()
        {
            unchecked
            {
                // unchecked lets the multiplications wrap instead of throwing. The hash uses the
                // same four fields as Equals, so equal dates hash alike; a null year hashes as 0.
                var hash = -501482289 * -1521134295 + Year.GetHashCode();
                hash = hash * -1521134295 + Month.GetHashCode();
                hash = hash * -1521134295 + Day.GetHashCode();
                return hash * -1521134295 + DayOfWeek.GetHashCode();
            }
        }

        /// <inheritdoc/>
        public static bool operator ==(Date? a, Date? b) => ReferenceEquals(a, b) || (!(a is null) && !(b is null) && (a.Year == b.Year) && (a.Month == b.Month) && (a.Day == b.Day) && (a.DayOfWeek == b.DayOfWeek));

        /// <inheritdoc/>
        public static bool operator !=(Date? a, Date? b) => !(a == b);

        /// <inheritdoc/>
        public override string ToString() => $"{(Year.HasValue ? Year.Value.AsString() : "*")}.{((Month == Month.Any) ? "*" : ((Byte)Month).AsString())}.{((Day == Day.Any) ? "*" : ((Byte)Day).AsString())}.{((DayOfWeek == DayOfWeek.Any) ? "*" : ((Byte)DayOfWeek).AsString())}";
        #endregion Object

        /// <inheritdoc/>
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);

        #region Compare

        internal static Int32 Compare<T>(T? a, T? b) where T : struct, IComparable<T>
        {
            // A missing value sorts before any present one, so an unspecified year orders before
            // 1900.
            if (!a.HasValue && !b.HasValue)
            {
                return 0;
            }
            if (!a.HasValue)
            {
                return -1;
            }
            if (!b.HasValue)
            {
                return 1;
            }
            return a.Value.CompareTo(b.Value);
        }

        /// <inheritdoc/>
        public Int32 CompareTo(Date? other)
        {
            // Any Date sorts after null.
            if (other is null) { return 1; }
            var yearCompare = Compare(Year, other.Year);
            if (yearCompare != 0) { return yearCompare; }
            // Fields compare in the order year, month, day, day of week, with the enums compared
            // by numeric value; the first difference decides.
            var monthCompare = Month.CompareTo(other.Month);
            if (monthCompare != 0) { return monthCompare; }
            var dayCompare = Day.CompareTo(other.Day);
            if (dayCompare != 0) { return dayCompare; }
            return DayOfWeek.CompareTo(other.DayOfWeek);
        }

        #endregion Compare
    }
}
