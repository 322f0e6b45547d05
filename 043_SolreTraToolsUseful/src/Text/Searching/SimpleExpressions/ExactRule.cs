/*
 * Matches a run of literal characters. Parse gathers characters until it reaches one that another
 * available rule claims as special, and Match compares that literal against the text at a
 * position, ignoring case.
 */
using System;
using System.Text;

namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    /// <summary>
    /// Represents a rule that matches a literal group of characters.
    /// </summary>
    public class ExactRule : IRule
    {
        private char[] specialCharacters = new char[0];

        /// <summary>
        /// The parameterless instance is the parser prototype in the available-rule list. Only the
        /// private constructor, which Parse calls, sets MatchingText.
        /// </summary>
        public ExactRule() { }

        private ExactRule(string matchingText)
        {
            this.MatchingText = matchingText;
        }

        public Match Match(SimpleExpression expr, int currentRule, string text, int start, out int end)
        {
            for (int i = 0; i < this.MatchingText.Length; i++)
            {
                if (i + start >= text.Length)
                {
                    end = start;
                    return null;
                }

                var ch = text[i + start];

                // A character matches when it is equal, equal after invariant lowercasing, or
                // equal after current-culture lowercasing, so "Cat" matches "cAT".
                if (ch != this.MatchingText[i] && char.ToLowerInvariant(ch) != char.ToLowerInvariant(this.MatchingText[i]) && char.ToLower(ch, System.Globalization.CultureInfo.CurrentCulture) != char.ToLower(this.MatchingText[i], System.Globalization.CultureInfo.CurrentCulture))
                {
                    end = start;
                    return null;
                }
            }

            // There is no lookahead: the literal is committed as soon as it matches, and the later
            // rules must work from this end.
            end = start + this.MatchingText.Length;

            return new Match(text, start, end, this);
        }

        public char[] SpecialCharacters
        {
            get { return this.specialCharacters; }
        }

        private string MatchingText { get; set; }



        public IRule Parse(SimpleExpression expr, string text, int start, out int end)
        {
            StringBuilder matchingCharacters = new StringBuilder();

            end = start;

            int i = start;
            for (; i < text.Length; i++)
            {
                char ch = text[i];
                bool isSpecialCharacter = false;

                // Any special character of a non-exact rule ends the literal. For "ab*c" with the
                // default rules, Parse from 0 collects "ab" and sets end to 2.
                foreach (var rule in expr.GetAvailableRules())
                {
                    // Do not check for special characters within an exact rule.
                    if (rule.GetType() == typeof(ExactRule))
                    {
                        continue;
                    }

                    for (int t = 0; isSpecialCharacter == false && t < rule.SpecialCharacters.Length; t++)
                    {
                        isSpecialCharacter = isSpecialCharacter || rule.SpecialCharacters[t] == ch;
                    }
                }

                if (isSpecialCharacter == true)
                {
                    break;
                }

                matchingCharacters.Append(ch);
            }

            // When the first character is already special, returns null with end left at start, so
            // the other rules can try that character.
            if (matchingCharacters.Length > 0)
            {
                end = i;

                return new ExactRule(matchingCharacters.ToString());
            }

            return null;
        }
    }
}
