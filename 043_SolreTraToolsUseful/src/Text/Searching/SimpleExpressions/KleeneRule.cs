/*
 * Implements '*'. Match consumes the shortest run of text after which the remaining rules match
 * the rest of the text through its end. It calls back into the expression to test each candidate
 * position.
 */
namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    /// <summary>
    /// Represents a rule that matches zero or more characters.
    /// </summary>
    public class KleeneRule : IRule
    {
        public char[] SpecialCharacters
        {
            get { return this.specialCharacters; }
        }

        private char[] specialCharacters = new char[] { '*' };


        public Match Match(SimpleExpression expr, int currentRule, string text, int start, out int end)
        {
            var rules = expr.GetRemainingRules(currentRule);

            if (rules.Count == 0)
            {
                // Nothing left to match, so the rest of the string can be consumed.
                end = text.Length;

                return new Match(text, start, end, this);
            }
            else
            {
                // Tries end positions in order from start, so the first success is the shortest
                // run. For "*b" on "aab", the remainder first matches at 2, which gives "aa".
                for (int i = start; i < text.Length; i++)
                {
                    if (expr.Match(rules, currentRule + 1, text, i) == true)
                    {
                        end = i;

                        return new Match(text, start, end, this);
                    }
                }

                // When no position works, yields an empty match instead of null, so the failure
                // shows up in the next rule.
                end = start;

                return new Match(text, start, end, this);
            }
        }


        public IRule Parse(SimpleExpression expr, string text, int start, out int end)
        {
            if (text[start] == '*')
            {
                end = start + 1;

                return new KleeneRule();
            }

            end = start;

            return null;
        }
    }
}
