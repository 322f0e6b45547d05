/*
 * Implements '%'. Match accepts exactly one character in the Unicode decimal digit category, which
 * includes non-ASCII digits, and does no lookahead. At the end of the text or on a non-digit, it
 * returns null with end unchanged.
 */
using System;

namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    /// <summary>
    /// Matches a single digit.
    /// </summary>
    internal class SingleDigitRule : IRule
    {
        public char[] SpecialCharacters { get; } = new char[] { '%' };

        public Match Match(SimpleExpression expr, int currentRule, string text, int start, out int end)
        {
            if (start >= text.Length)
            {
                end = start;
                return null;
            }

            if (Char.GetUnicodeCategory(text[start]) == System.Globalization.UnicodeCategory.DecimalDigitNumber)
            {
                end = start + 1;

                return new Match(text, start, end, this);
            }

            end = start;

            return null;
        }

        public IRule Parse(SimpleExpression expr, string text, int start, out int end)
        {
            // Reads text[start] without a bounds check, because ParseExpression keeps start inside
            // the pattern.
            if (text[start] == '%')
            {
                end = start + 1;

                return new SingleDigitRule();
            }

            end = start;

            return null;
        }
    }
}
