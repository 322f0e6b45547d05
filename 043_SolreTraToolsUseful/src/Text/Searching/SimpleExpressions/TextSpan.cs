/*
 * Holds a start index and an exclusive end index over a string, as FindAll produces them and the
 * replacement helpers consume them. SpannedText cuts the substring on every read.
 */
namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    public class TextSpan
    {
        public int Start { get; private set; }
        public int End { get; private set; }
        public string Text { get; private set; }
        public string SpannedText { get { return this.Text.Substring(this.Start, this.End - this.Start); } }

        public TextSpan(string text, int start, int end)
        {
            this.Text = text;
            this.Start = start;
            this.End = end;
        }
    }
}
