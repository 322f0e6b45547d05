/*
 * Compiles a pattern into a list of rules by offering each position to every available rule's
 * Parse in turn. It then matches text by running those rules left to right, each starting where
 * the previous one ended, and requires the whole text to be consumed. Lookahead rules call back
 * into Match with the rules after their own index. Find temporarily surrounds the rules with
 * KleeneRule instances to locate a substring. FindAll repeats Find, and the replacement helpers
 * rebuild strings from the resulting spans.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    public class SimpleExpression
    {
        /// <summary>
        /// Prototype rules whose Parse methods compile the pattern. Their order is the order in
        /// which they are tried at each position.
        /// </summary>
        private List<IRule> AvailableRules { get; set; }
        /// <summary>
        /// The compiled sequence that Match, GetMatches and Find run in order. Find inserts and
        /// removes rules here during a call.
        /// </summary>
        private List<IRule> Rules { get; set; }

        public SimpleExpression(string simex)
        {
            this.Rules = new List<IRule>();

            this.AvailableRules = new List<IRule>
            {
                new ExactRule(),
                new OneOrNoneRule(),
                new KleeneRule(),
                new NumberRule(),
                new SingleDigitRule()
            };

            this.ParseExpression(simex);
        }

        public SimpleExpression(string simex, IEnumerable<IRule> rules)
        {
            this.Rules = new List<IRule>();
            this.AvailableRules = new List<IRule>(rules);

            this.ParseExpression(simex);
        }

        private void ParseExpression(string simex)
        {
            int end = 0;

            while (end < simex.Length)
            {
                int start = end;

                // Each available rule gets one attempt per pass and advances end when it succeeds,
                // so one pass can add several rules: "ab*" yields an exact "ab" and then a Kleene
                // rule. The end < simex.Length test keeps Parse methods from reading past the
                // pattern.
                for (int i = 0; i < this.AvailableRules.Count && end < simex.Length; i++)
                {
                    var rule = this.AvailableRules[i].Parse(this, simex, end, out end);

                    if (rule != null)
                    {
                        this.Rules.Add(rule);
                    }
                }

                // A full pass without progress means no rule accepts the character at start. An
                // empty pattern produces no rules and then matches only empty text.
                if (end == start)
                {
                    throw new ArgumentException("Unable to parse the given expression: " + simex + ".", "simex");
                }
            }
        }

        public IList<IRule> GetAvailableRules()
        {
            // Returns a copy, so callers cannot change the rule set.
            return new List<IRule>(this.AvailableRules);
        }

        public IList<IRule> GetRemainingRules(int currentRule)
        {
            var rules = new List<IRule>();

            for (int i = currentRule + 1; i < this.Rules.Count; i++)
            {
                rules.Add(this.Rules[i]);
            }

            return rules;
        }

        public bool Match(string text)
        {
            return this.Match(this.Rules, 0, text, 0);
        }

        /// <summary>
        /// currentRule is the index in Rules of the first entry of rules, and it advances with each
        /// rule so that lookahead rules know their position. The method succeeds only if every rule
        /// matches and the last end equals text.Length. An empty rules list therefore succeeds only
        /// when start is the text length.
        /// </summary>
        public bool Match(IList<IRule> rules, int currentRule, string text, int start)
        {
            int end = start;

            foreach (var rule in rules)
            {
                if (rule.Match(this, currentRule, text, end, out end) == null)
                {
                    return false;
                }

                currentRule++;
            }

            return end == text.Length;
        }

        /// <summary>
        /// Runs the same chain as Match but keeps each rule's span. Returns null on a failed rule
        /// or on leftover text.
        /// </summary>
        public List<Match> GetMatches(string text)
        {
            var matches = new List<Match>();

            int end = 0;

            for (int i = 0; i < this.Rules.Count; i++)
            {
                var match = this.Rules[i].Match(this, i, text, end, out end);

                if (match == null)
                {
                    return null;
                }

                matches.Add(match);
            }

            return (end == text.Length ? matches : null);
        }

        public static void Find(string simex, string text, int start, out int matchStart, out int matchEnd)
        {
            Find(new SimpleExpression(simex), text, start, out matchStart, out matchEnd);
        }

        /// <summary>
        /// Finds the first substring from start that the pattern matches. A leading Kleene rule
        /// selects the earliest position where the rest fits, and a trailing one absorbs the
        /// remaining text. expr.Rules is changed during the call and restored before it returns.
        /// </summary>
        public static void Find(SimpleExpression expr, string text, int start, out int matchStart, out int matchEnd)
        {
            // Each flag is true when the expression already begins or ends with a KleeneRule, in
            // which case nothing is inserted or later removed.
            bool prependedRule = false;
            bool appendedRule = false;

            if (expr.Rules.Count == 0)
            {
                matchStart = -1;
                matchEnd = -1;

                return;
            }

            if (expr.Rules[0].GetType() == typeof(KleeneRule))
            {
                prependedRule = true;
            }
            else
            {
                expr.Rules.Insert(0, new KleeneRule());
            }

            if (expr.Rules[expr.Rules.Count - 1].GetType() == typeof(KleeneRule))
            {
                appendedRule = true;
            }
            else
            {
                expr.Rules.Add(new KleeneRule());
            }

            List<Match> matches = new List<Match>();
            int end = start;

            for (int i = 0; i < expr.Rules.Count; i++)
            {
                var match = expr.Rules[i].Match(expr, i, text, end, out end);

                if (match == null)
                {
                    // Removes any inserted rules before reporting no match as -1.
                    if (prependedRule == false)
                    {
                        expr.Rules.RemoveAt(0);
                    }

                    if (appendedRule == false)
                    {
                        expr.Rules.RemoveAt(expr.Rules.Count - 1);
                    }

                    matchStart = -1;
                    matchEnd = -1;

                    return;
                }

                matches.Add(match);
            }

            if (prependedRule == false)
            {
                expr.Rules.RemoveAt(0);
            }

            if (appendedRule == false)
            {
                expr.Rules.RemoveAt(expr.Rules.Count - 1);
            }

            // For "b" on "abc", the rules become [*, b, *] and match (0,1), (1,2) and (2,3), so
            // matchStart is matches[1].Start = 1 and matchEnd is matches[1].End = 2.
            matchStart = matches[prependedRule == true ? 0 : 1].Start;
            matchEnd = matches[matches.Count - (appendedRule == true ? 1 : 2)].End;

            return;
        }

        /// <summary>
        /// Collects successive non-overlapping matches, each search starting where the previous
        /// match ended. foundMatch is set when Find reports -1, and that ends the loop.
        /// </summary>
        public static List<TextSpan> FindAll(string simex, string text)
        {
            var spans = new List<TextSpan>();

            var expr = new SimpleExpression(simex);

            int start = 0;
            bool foundMatch = false;

            while (foundMatch == false && start < text.Length)
            {
                int matchStart = 0;
                int matchEnd = 0;

                Find(expr, text, start, out matchStart, out matchEnd);

                if (matchStart == -1 || matchEnd == -1)
                {
                    foundMatch = true;
                }
                else
                {
                    spans.Add(new TextSpan(text, matchStart, matchEnd));
                    start = matchEnd;
                }
            }

            return spans;
        }

        /// <summary>
        /// Creates a string that replaces all of the spanned text with the replacement text.
        /// </summary>
        /// <param name="text">The text that contains the spans.</param>
        /// <param name="spans">The spans within the text.</param>
        /// <param name="replacementText">The replacement text.</param>
        /// <returns>A new string with the spans replaced.</returns>
        public static string ReplaceAll(string text, List<TextSpan> spans, string replacementText)
        {
            // With no spans, the original string is returned. Otherwise the spans must be sorted
            // and non-overlapping over text: "abcabc" with spans (1,2) and (4,5) and replacement
            // "X" becomes "aXcaXc".
            if (spans.Count == 0)
            {
                return text;
            }

            StringBuilder str = new StringBuilder();
            int current = 0;

            for (int i = 0; i < spans.Count; i++)
            {
                var span = spans[i];

                if (current < span.Start)
                {
                    str.Append(text.Substring(current, span.Start - current));
                }

                str.Append(replacementText);

                current = span.End;
            }

            if (current < text.Length)
            {
                str.Append(text.Substring(current));
            }

            return str.ToString();
        }

        /// <summary>
        /// Keeps only the information matched in the spans.
        /// </summary>
        public static string KeepOnly(List<TextSpan> spans)
        {
            // Concatenates the spanned texts in list order and drops everything between them.
            StringBuilder str = new StringBuilder();

            for (int i = 0; i < spans.Count; i++)
            {
                str.Append(spans[i].SpannedText);
            }

            return str.ToString();
        }

        /// <summary>
        /// Creates a string that replaces all of the text not in the spans with the replacement text.
        /// </summary>
        /// <param name="text">The text that contains the spans.</param>
        /// <param name="spans">The spans within the text.</param>
        /// <param name="replacementText">The replacement text.</param>
        /// <returns>A new string with the spans replaced.</returns>
        public static string ReplaceAllNonMatches(string text, List<TextSpan> spans, string replacementText)
        {
            // Each gap, whatever its length, becomes one copy of the replacement: "abcabc" with
            // spans (1,2) and (4,5) and "-" gives "-b-b-". Non-empty text with no spans gives the
            // replacement alone.
            StringBuilder str = new StringBuilder();
            int current = 0;

            for (int i = 0; i < spans.Count; i++)
            {
                var span = spans[i];

                if (current < span.Start)
                {
                    str.Append(replacementText);
                }

                str.Append(span.SpannedText);

                current = span.End;
            }

            if (current < text.Length)
            {
                str.Append(replacementText);
            }

            return str.ToString();
        }
    }
}
