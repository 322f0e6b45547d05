/*
 * Gives the month octet values a Date carries: 1 to 12 name the months, 13 and 14 mean odd and
 * even months, and 255 means any month.
 */
namespace SolreTra.Tools.Garvevex.DataTypes {
    /// <summary>
    /// Month octet of a <see cref="Date"/>.
    /// </summary>
    public enum Month : byte {
        January = 0x01,
        February = 0x02,
        March = 0x03,
        April = 0x04,
        May = 0x05,
        June = 0x06,
        July = 0x07,
        August = 0x08,
        September = 0x09,
        October = 0x0A,
        November = 0x0B,
        December = 0x0C,
        Odd = 0x0D,
        Even = 0x0E,
        Any = 0xFF,
    }
}
