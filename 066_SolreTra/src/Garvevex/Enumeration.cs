using System;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// Parses enum values from their number or name text, with a fallback for text that does not parse.
    /// </summary>
    public static class Enumeration
    {
        /// <summary>Parses the number with parse; null or unparsable text gives the fallback.</summary>
        public static TEnum Parse<TEnum, TNumber>(string text, Func<string, TNumber> parse, TEnum fallback)
        {
            if (text == null)
            {
                return fallback;
            }

            try
            {
                return (TEnum)Enum.ToObject(typeof(TEnum), parse(text));
            }
            catch (FormatException)
            {
                return fallback;
            }
            catch (OverflowException)
            {
                return fallback;
            }
        }

        /// <summary>Parses the member name; null or an unknown name gives the fallback.</summary>
        public static TEnum ParseText<TEnum>(string text, bool ignoreCase, TEnum fallback) where TEnum : struct
        {
            TEnum result;
            return text != null && Enum.TryParse(text, ignoreCase, out result) ? result : fallback;
        }
    }
}
