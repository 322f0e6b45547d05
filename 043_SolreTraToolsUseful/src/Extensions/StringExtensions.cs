using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Exceptions;

namespace SolreTra.Tools.Useful.Extensions
{
    /// <summary>
    /// Extensions for <see cref="string"/>.
    /// </summary>
    public static class StringExtensions
    {
        /// <summary>
        /// Returns a <see cref="IEnumerable{T}"/> of the lines in this string.  By default, newline characters are discarded in this enumeration.
        /// </summary>
        /// <param name="str">The string to separate into lines.</param>
        /// <param name="stripNewLineCharacters">Whether or not to remove newline characters from the end of each line before returning.</param>
        public static IEnumerable<string> Lines(this string str, bool stripNewLineCharacters = true)
        {
            // cr records that the previous character was '\r', so that a following '\n' can be
            // joined to it as one "\r\n" break.
            var cr = false;
            var anchor = 0;

            // Line breaks recognised are "\n", "\r" and "\r\n"; for example "a\r\nb\rc" gives "a",
            // "b", "c".
            for (var i = 0; i < str.Length; i++)
            {
                switch (str[i])
                {
                    case '\n':
                        if (cr)
                        {
                            // anchor is the start of the line and i-1 holds the '\r'. When
                            // stripping, i - anchor - 1 drops the '\r'; when keeping, i - anchor +
                            // 1 includes both '\r' and '\n'.
                            yield return str.Substring(anchor, i - anchor - (stripNewLineCharacters ? 1 : -1));
                            cr = false;
                        }
                        else
                        {
                            yield return str.Substring(anchor, i - anchor + (stripNewLineCharacters ? 0 : 1));
                        }
                        // The next line starts right after the '\n'.
                        anchor = i + 1;
                        break;
                    case '\r':
                        if (cr)
                        {
                            // Two '\r' in a row: the earlier one ends a line. Because anchor was
                            // never advanced past that '\r', it is removed from the length here.
                            yield return str.Substring(anchor, i - anchor - (stripNewLineCharacters ? 1 : 0));
                            // anchor is set to the current '\r', not past it, so the next line's
                            // length calculation has to remove it again.
                            anchor = i;
                        }
                        cr = true;
                        break;
                    default:
                        if (cr)
                        {
                            // A lone '\r' followed by an ordinary character ends the line; the new
                            // line begins at this character.
                            yield return str.Substring(anchor, i - anchor - (stripNewLineCharacters ? 1 : 0));
                            anchor = i;
                            cr = false;
                        }
                        break;
                }
            }

            // A trailing '\r' still ends a line. Because it produces a line here, "a\r" yields "a"
            // once and no empty line follows it.
            if (cr)
            {
                yield return str.Substring(anchor, str.Length - anchor - (stripNewLineCharacters ? 1 : 0));
            }
            else if (anchor < str.Length)
            {
                yield return str.Substring(anchor, str.Length - anchor);
            }
        }

        /// <summary>
        /// Returns whether or not the given string is empty.
        /// </summary>
        /// <param name="s">The string to test.</param>
        /// <returns>Whether or not the string is empty.</returns>
        public static bool IsEmpty(this string s) => s.Length == 0;
    }
}
