/*
 * Converts invariant-culture text to numbers and booleans and back, in the forms used for XML
 * text. Each target type has one static TryParser delegate. The ToX methods pass that delegate to
 * the shared Parse, which returns the value, returns the default, or throws FormatException, as
 * the options ask. The TryToX methods call the delegate directly. The formatting methods write
 * invariant text, with booleans as "1" or "0" and floating values in round-trip form.
 */
namespace SolreTra.Tools.Useful.Extensions
{
    using System;
    using System.Globalization;

    /// <summary>
    /// Converts between text and numbers or booleans with the invariant culture (XML text).
    /// </summary>
    public static class FormattingExtensions
    {
        /// <summary>
        /// Integer parsing allows surrounding blanks and a leading sign, but no thousands
        /// separators or decimals, so "1,000" and "2.0" fail.
        /// </summary>
        private const NumberStyles IntegerStyle = NumberStyles.Integer;
        /// <summary>
        /// Real parsing also allows a decimal point, an exponent and thousands separators. With the
        /// invariant culture, "1,234.5e1" parses as 12345.
        /// </summary>
        private const NumberStyles RealStyle = NumberStyles.Float | NumberStyles.AllowThousands;

        /// <summary>
        /// A custom delegate is needed because Func cannot carry an out parameter. Each parser
        /// below fixes the number style and the invariant culture.
        /// </summary>
        private delegate bool TryParser<T>(string s, out T value);

        /// <summary>
        /// Text outside the type's range, such as "256" for a byte, makes TryParse return false. It
        /// is then handled like any other bad text, giving the default or a FormatException, never
        /// an OverflowException.
        /// </summary>
        private static readonly TryParser<byte> ByteParser = (string s, out byte v) => byte.TryParse(s, IntegerStyle, CultureInfo.InvariantCulture, out v);
        private static readonly TryParser<short> Int16Parser = (string s, out short v) => short.TryParse(s, IntegerStyle, CultureInfo.InvariantCulture, out v);
        private static readonly TryParser<ushort> UInt16Parser = (string s, out ushort v) => ushort.TryParse(s, IntegerStyle, CultureInfo.InvariantCulture, out v);
        private static readonly TryParser<int> Int32Parser = (string s, out int v) => int.TryParse(s, IntegerStyle, CultureInfo.InvariantCulture, out v);
        private static readonly TryParser<uint> UInt32Parser = (string s, out uint v) => uint.TryParse(s, IntegerStyle, CultureInfo.InvariantCulture, out v);
        private static readonly TryParser<long> Int64Parser = (string s, out long v) => long.TryParse(s, IntegerStyle, CultureInfo.InvariantCulture, out v);
        private static readonly TryParser<float> FloatParser = (string s, out float v) => float.TryParse(s, RealStyle, CultureInfo.InvariantCulture, out v);
        private static readonly TryParser<double> DoubleParser = (string s, out double v) => double.TryParse(s, RealStyle, CultureInfo.InvariantCulture, out v);

        /// <summary>
        /// XML booleans: "true", "false", "1" or "0" (case and outer blanks do not count).
        /// </summary>
        private static readonly TryParser<bool> BooleanParser = (string s, out bool v) =>
        {
            // Null text stays null here and ends in bool.TryParse returning false.
            var text = s?.Trim();
            // v is set first, so "1" returns true at once and "0" returns true with v false. Any
            // other text falls to bool.TryParse, which accepts "True" or "false" in any case and
            // overwrites v.
            v = text == "1";
            return v || text == "0" || bool.TryParse(text, out v);
        };

        /// <summary>
        /// Gives the parsed value; on failure the default value or a <see cref="FormatException"/>, as <paramref name="options"/> says.
        /// </summary>
        private static T Parse<T>(string s, ParseFailureHandlingOptions options, TryParser<T> tryParse)
        {
            // Null text fails every parser here, so it also ends in the default or the exception.
            if (tryParse(s, out var value))
            {
                return value;
            }

            // Any option other than ReturnDefault leads to the exception.
            if (options == ParseFailureHandlingOptions.ReturnDefault)
            {
                return default(T);
            }

            // For example, parsing "abc" as an int gives the message "The text 'abc' is not a
            // valid Int32."
            throw new FormatException($"The text '{s ?? "(null)"}' is not a valid {typeof(T).Name}.");
        }

        public static byte ToByte(this string s) => Parse(s, ParseFailureHandlingOptions.ThrowException, ByteParser);

        public static byte ToByte(this string s, ParseFailureHandlingOptions options) => Parse(s, options, ByteParser);

        public static short ToInt16(this string s) => Parse(s, ParseFailureHandlingOptions.ThrowException, Int16Parser);

        public static short ToInt16(this string s, ParseFailureHandlingOptions options) => Parse(s, options, Int16Parser);

        public static ushort ToUInt16(this string s) => Parse(s, ParseFailureHandlingOptions.ThrowException, UInt16Parser);

        public static ushort ToUInt16(this string s, ParseFailureHandlingOptions options) => Parse(s, options, UInt16Parser);

        public static int ToInt32(this string s) => Parse(s, ParseFailureHandlingOptions.ThrowException, Int32Parser);

        public static int ToInt32(this string s, ParseFailureHandlingOptions options) => Parse(s, options, Int32Parser);

        public static uint ToUInt32(this string s) => Parse(s, ParseFailureHandlingOptions.ThrowException, UInt32Parser);

        public static uint ToUInt32(this string s, ParseFailureHandlingOptions options) => Parse(s, options, UInt32Parser);

        public static long ToInt64(this string s, ParseFailureHandlingOptions options) => Parse(s, options, Int64Parser);

        public static float ToFloat(this string s) => Parse(s, ParseFailureHandlingOptions.ThrowException, FloatParser);

        public static float ToFloat(this string s, ParseFailureHandlingOptions options) => Parse(s, options, FloatParser);

        public static double ToDouble(this string s) => Parse(s, ParseFailureHandlingOptions.ThrowException, DoubleParser);

        public static double ToDouble(this string s, ParseFailureHandlingOptions options) => Parse(s, options, DoubleParser);

        public static bool ToBoolean(this string s) => Parse(s, ParseFailureHandlingOptions.ThrowException, BooleanParser);

        public static bool ToBoolean(this string s, ParseFailureHandlingOptions options) => Parse(s, options, BooleanParser);

        /// <summary>
        /// Gives <paramref name="defaultValue"/> when the text is no boolean.
        /// </summary>
        public static bool ToBoolean(this string s, bool defaultValue) => BooleanParser(s, out var value) ? value : defaultValue;

        /// <summary>
        /// The TryTo methods skip Parse and pass on the parser's out value directly. On failure
        /// that value is what the parser left, the default for the type.
        /// </summary>
        public static bool TryToByte(this string s, out byte value) => ByteParser(s, out value);

        public static bool TryToInt16(this string s, out short value) => Int16Parser(s, out value);

        public static bool TryToUInt16(this string s, out ushort value) => UInt16Parser(s, out value);

        public static bool TryToInt32(this string s, out int value) => Int32Parser(s, out value);

        public static bool TryToUInt32(this string s, out uint value) => UInt32Parser(s, out value);

        public static bool TryToFloat(this string s, out float value) => FloatParser(s, out value);

        public static bool TryToDouble(this string s, out double value) => DoubleParser(s, out value);

        public static bool TryToBoolean(this string s, out bool value) => BooleanParser(s, out value);

        /// <summary>
        /// Formats <paramref name="format"/> with the invariant culture.
        /// </summary>
        public static string FormatInvariant(this string format, params object[] args) => string.Format(CultureInfo.InvariantCulture, format, args);

        /// <summary>
        /// Invariant text of a number; an enumeration gives its number.
        /// </summary>
        public static string AsString(this IFormattable value) => value is Enum ? value.ToString("D", null) : value.ToString(null, CultureInfo.InvariantCulture);

        /// <summary>
        /// "1" or "0", as booleans are stored.
        /// </summary>
        public static string AsString(this bool value) => value ? "1" : "0";

        /// <summary>
        /// Invariant text that parses back to the same value.
        /// </summary>
        public static string ToRoundtripableString(this float value) => value.ToString("R", CultureInfo.InvariantCulture);

        public static string ToRoundtripableString(this double value) => value.ToString("R", CultureInfo.InvariantCulture);
    }
}
