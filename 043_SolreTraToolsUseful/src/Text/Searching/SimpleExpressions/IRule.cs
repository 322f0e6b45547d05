/*
 * Rule contract: Parse reads a rule from text and Match tests text, and both report an end
 * position through out.
 */
namespace SolreTra.Tools.Useful.Text.Searching.SimpleExpressions
{
    public interface IRule
    {
        char[] SpecialCharacters { get; }
        Match? Match(SimpleExpression expr, int currentRule, string text, int start, out int end);
        IRule? Parse(SimpleExpression expr, string text, int start, out int end);
    }
}
