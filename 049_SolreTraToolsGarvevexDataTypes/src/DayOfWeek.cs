namespace SolreTra.Tools.Garvevex.DataTypes {
    /// <summary>
    /// Value of Date OID Day of week Part. Some values (e.g. _any_) are only valid when used as Date ranges and should not be
    /// confused with the Time part of the OID (Hour, Minute, Second, Millisecond).
    /// </summary>
    public enum DayOfWeek : byte {
        /// <summary>
        /// Day of week Monday.
        /// </summary>
        Monday = 0x01,

        /// <summary>
        /// Day of week Tuesday.
        /// </summary>
        Tuesday = 0x02,

        /// <summary>
        /// Day of week Wednesday.
        /// </summary>
        Wednesday = 0x03,

        /// <summary>
        /// Day of week Thursday.
        /// </summary>
        Thursday = 0x04,

        /// <summary>
        /// Day of week Friday.
        /// </summary>
        Friday = 0x05,

        /// <summary>
        /// Day of week Saturday.
        /// </summary>
        Saturday = 0x06,

        /// <summary>
        /// Day of week Sunday.
        /// </summary>
        Sunday = 0x07,

        /// <summary>
        /// All days of week.
        /// </summary>
        Any = 0xFF,
    }
}
