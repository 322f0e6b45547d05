using System;

namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    /// <summary>
    /// Represents a rule that matches a decimal number.
    /// </summary>
    public class NumberRule : IRule
    {
        public char[] SpecialCharacters
        {
            get { return this.specialCharacters; }
        }

        private char[] specialCharacters = new char[] { '#' };


        public Match Match(SimpleExpression expr, int currentRule, string text, int start, out int end)
        {
            // At end of text there is nothing to consume, so the rule fails.
            if (start >= text.Length)
            {
                end = start;

                return null;
            }

            // This rule will attempt greedy matching; it will run through all decimal digits to attempt
            // to consume all remaining numbers.

            var rules = expr.GetRemainingRules(currentRule);

            int matchedNumbers = 0;

            for (int i = start; i < text.Length; i++)
            {
                // Digits are tested by Unicode category, so digits from other scripts count as
                // well as 0-9.
                if (Char.GetUnicodeCategory(text[i]) != System.Globalization.UnicodeCategory.DecimalDigitNumber)
                {
                    break;
                }

                matchedNumbers++;
            }

            if (matchedNumbers == 0)
            {
                // A literal '#' is consumed as a one-character match when no digit is present.
                if (text[start] == '#')
                {
                    // The previous syntax didn't allow for this to match in the given place.
                    end = start + 1;
                    return new Match(text, start, end, this);
                }
            }
            else
            { // Loop through each option, longest match first, shortening the match each time we fail to find a rule that works.
                // Backtracks from the longest run. For example, with "123" and a following "3",
                // the run "12" is chosen.
                while (matchedNumbers > 0)
                {
                    if (expr.Match(rules, currentRule + 1, text, start + matchedNumbers) == true)
                    {
                        end = start + matchedNumbers;

                        return new Match(text, start, end, this);
                    }

                    matchedNumbers--;
                }
            }

            end = start;

            return null;
        }


        public IRule Parse(SimpleExpression expr, string text, int start, out int end)
        {
            if (text[start] == '#')
            {
                end = start + 1;

                return new NumberRule();
            }

            end = start;

            return null;
        }
    }
}
