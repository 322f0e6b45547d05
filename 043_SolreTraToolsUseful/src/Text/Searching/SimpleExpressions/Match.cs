/*
 * Records the part of a string that one rule consumed, as a start index and an exclusive end
 * index. MatchedText is cut from Text on every read, so Start 2 and End 5 give three characters.
 */
namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    public class Match
    {
        public string Text { get; private set; }
        public int Start { get; private set; }
        public int End { get; private set; }
        public IRule Rule { get; private set; }
        public string MatchedText { get { return this.Text.Substring(this.Start, this.End - this.Start); } }

        public Match(string text, int start, int end, IRule rule)
        {
            this.Text = text;
            this.Start = start;
            this.End = end;
            this.Rule = rule;
        }
    }
}
