namespace SolreTra.Tools.Garvevex.DataTypes {
    /// <summary>
    /// Value of Date OID Day Part. Some values (e.g. _last_ or _all_) are only valid when used as Date ranges and should not
    /// be confused with the Time part of the OID (Hour, Minute, Second, Millisecond).
    /// </summary>
    /// <remarks>
    /// This describes the choice of specific day of month, specific other option.
    /// </remarks>
    public enum Day : byte {
        /// <summary>
        /// A specific day 1.
        /// </summary>
        Day1 = 0x01,

        /// <summary>
        /// A specific day 2.
        /// </summary>
        Day2 = 0x02,

        /// <summary>
        /// A specific day 3.
        /// </summary>
        Day3 = 0x03,

        /// <summary>
        /// A specific day 4.
        /// </summary>
        Day4 = 0x04,

        /// <summary>
        /// A specific day 5.
        /// </summary>
        Day5 = 0x05,

        /// <summary>
        /// A specific day 6.
        /// </summary>
        Day6 = 0x06,

        /// <summary>
        /// A specific day 7.
        /// </summary>
        Day7 = 0x07,

        /// <summary>
        /// A specific day 8.
        /// </summary>
        Day8 = 0x08,

        /// <summary>
        /// A specific day 9.
        /// </summary>
        Day9 = 0x09,

        /// <summary>
        /// A specific day 10.
        /// </summary>
        Day10 = 0x0A,

        /// <summary>
        /// A specific day 11.
        /// </summary>
        Day11 = 0x0B,

        /// <summary>
        /// A specific day 12.
        /// </summary>
        Day12 = 0x0C,

        /// <summary>
        /// A specific day 13.
        /// </summary>
        Day13 = 0x0D,

        /// <summary>
        /// A specific day 14.
        /// </summary>
        Day14 = 0x0E,

        /// <summary>
        /// A specific day 15.
        /// </summary>
        Day15 = 0x0F,

        /// <summary>
        /// A specific day 16.
        /// </summary>
        Day16 = 0x10,

        /// <summary>
        /// A specific day 17.
        /// </summary>
        Day17 = 0x11,

        /// <summary>
        /// A specific day 18.
        /// </summary>
        Day18 = 0x12,

        /// <summary>
        /// A specific day 19.
        /// </summary>
        Day19 = 0x13,

        /// <summary>
        /// A specific day 20.
        /// </summary>
        Day20 = 0x14,

        /// <summary>
        /// A specific day 21.
        /// </summary>
        Day21 = 0x15,

        /// <summary>
        /// A specific day 22.
        /// </summary>
        Day22 = 0x16,

        /// <summary>
        /// A specific day 23.
        /// </summary>
        Day23 = 0x17,

        /// <summary>
        /// A specific day 24.
        /// </summary>
        Day24 = 0x18,

        /// <summary>
        /// A specific day 25.
        /// </summary>
        Day25 = 0x19,

        /// <summary>
        /// A specific day 26.
        /// </summary>
        Day26 = 0x1A,

        /// <summary>
        /// A specific day 27.
        /// </summary>
        Day27 = 0x1B,

        /// <summary>
        /// A specific day 28.
        /// </summary>
        Day28 = 0x1C,

        /// <summary>
        /// A specific day 29.
        /// </summary>
        Day29 = 0x1D,

        /// <summary>
        /// A specific day 30.
        /// </summary>
        Day30 = 0x1E,

        /// <summary>
        /// A specific day 31.
        /// </summary>
        Day31 = 0x1F,

        /// <summary>
        /// The last day of the month.
        /// </summary>
        Last = 0x20,

        /// <summary>
        /// One of: the 1st, 3rd, 5th, May 31st, etc.
        /// </summary>
        Odd = 0x21,

        /// <summary>
        /// One of: the 2nd, 4th, 6th, April 30th, etc.
        /// </summary>
        Even = 0x22,

        /// <summary>
        /// Any day.
        /// </summary>
        Any = 0xFF,
    }
}
