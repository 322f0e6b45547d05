/*
 * Implements '?'. Match prefers consuming one character and falls back to consuming none, taking
 * whichever lets the remaining rules match through to the end of the text.
 */
namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    /// <summary>
    /// Represents a rule that matches either one or no characters.
    /// </summary>
    public class OneOrNoneRule : IRule
    {
        public char[] SpecialCharacters { get; } = new char[] { '?' };

        public Match Match(SimpleExpression expr, int currentRule, string text, int start, out int end)
        {
            var rules = expr.GetRemainingRules(currentRule);

            // For "a?" on "ab", the exact rule ends at 1 and the empty remainder matches only at
            // 2, so 'b' is consumed. On "a", the second check succeeds at 1.
            if (expr.Match(rules, currentRule + 1, text, start + 1) == true)
            {
                end = start + 1;

                return new Match(text, start, end, this);
            }
            else if (expr.Match(rules, currentRule + 1, text, start) == true)
            {
                end = start;

                return new Match(text, start, end, this);
            }

            end = start;

            return null;
        }


        public IRule Parse(SimpleExpression expr, string text, int start, out int end)
        {
            if (text[start] == '?')
            {
                end = start + 1;

                return new OneOrNoneRule();
            }

            end = start;

            return null;
        }
    }
}
