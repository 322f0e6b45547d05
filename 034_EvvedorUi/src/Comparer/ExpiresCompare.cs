/*
 * Sorts expiry texts by rank. Rank 0 is text that is no date, rank 1 is a date in one of the two
 * formats, and rank 2 is Never, either the invariant constant or its translation. Dates are
 * ordered by their parsed value. Any remaining tie falls back to a current-culture text
 * comparison.
 */
namespace Evvedor.Ui.Comparer
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Evvedor.Ui.Constants;

    /// <summary>
    /// Orders the shown expiry texts by date: texts that are no date first, then the dates, then
    /// "Never".
    /// </summary>
    public class ExpiresCompare : IComparer<string>
    {
        private static readonly string[] Formats = { SamConstants.DateFormat, SamConstants.DateFormatFullMonth };

        public int Compare(string x, string y)
        {
            int result = Rank(x).CompareTo(Rank(y));
            // Only rank 1 values are parsed, so ParseExact cannot throw here. For example, Never
            // against a date gives 2 compared with 1, which is positive.
            if (result == 0 && Rank(x) == 1)
            {
                result = Parse(x).CompareTo(Parse(y));
            }
            // This also orders equal dates written in different formats, so the order stays
            // stable.
            return result != 0 ? result : string.Compare(x, y, StringComparison.CurrentCulture);
        }

        private static int Rank(string expires)
        {
            if (string.Equals(expires, SamConstants.Never, StringComparison.OrdinalIgnoreCase) || string.Equals(expires, TranslationSource.Instance[SamConstants.Never]))
            {
                return 2;
            }
            // A null or unparsable text ranks 0 and sorts before all dates.
            return DateTime.TryParseExact(expires, Formats, CultureInfo.CurrentCulture, DateTimeStyles.None, out _) ? 1 : 0;
        }

        private static DateTime Parse(string expires) => DateTime.ParseExact(expires, Formats, CultureInfo.CurrentCulture, DateTimeStyles.None);
    }
}
