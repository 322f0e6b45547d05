/*
 * Tokenizes the condition with one regular expression in the constructor, then Evaluate parses the
 * tokens by recursive descent and throws FormatException if tokens are left over; OR binds looser
 * than AND, and AND binds looser than NOT. In a comparison, a string side becomes a number when
 * the other side is a number, and versions are compared as versions. Anything else is compared as
 * text, ordinally, with a missing variable counting as empty.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace BurnEngineHost
{
    /// <summary>
    /// Burn's condition syntax: variables, numbers, "strings" and v1.2.3 versions; comparisons
    /// = &lt;&gt; &lt; &gt; &lt;= &gt;= (prefix ~ for case-insensitive strings), &gt;&lt; (contains), &lt;&lt; (starts
    /// with), &gt;&gt; (ends with); NOT, AND, OR and parentheses. A lone operand is true when it is
    /// set and not 0 or empty.
    /// </summary>
    internal class Condition
    {
        private static readonly Regex Token = new Regex(@"\s*(""[^""]*""|v\d+(\.\d+)*|-?\d+|~?(<>|<=|>=|><|<<|>>|=|<|>)|\(|\)|[A-Za-z_][\w.]*)");
        private readonly List<string> tokens = new List<string>();
        private readonly IDictionary<string, object> variables;
        private int position;

        public Condition(string text, IDictionary<string, object> variables)
        {
            this.variables = variables;
            var index = 0;
            while (index < text.Length && text.Substring(index).Trim().Length > 0)
            {
                var match = Token.Match(text, index);
                if (!match.Success || match.Index != index)
                    throw new FormatException("Bad condition at " + index + ": " + text);
                tokens.Add(match.Groups[1].Value);
                index += match.Length;
            }
        }

        public bool Evaluate()
        {
            var result = Or();
            if (position != tokens.Count)
                throw new FormatException("Unexpected '" + tokens[position] + "' in condition");
            return result;
        }

        private string Peek => position < tokens.Count ? tokens[position] : null;

        private bool Or()
        {
            var result = And();
            while (string.Equals(Peek, "OR", StringComparison.Ordinal)) { position++; result = And() | result; }
            return result;
        }

        private bool And()
        {
            var result = Not();
            while (string.Equals(Peek, "AND", StringComparison.Ordinal)) { position++; result = Not() & result; }
            return result;
        }

        private bool Not()
        {
            if (Peek == "NOT") { position++; return !Not(); }
            if (Peek == "(")
            {
                position++;
                var inner = Or();
                if (tokens[position++] != ")")
                    throw new FormatException("Missing ) in condition");
                return inner;
            }
            var left = Operand();
            if (Peek == null || !Regex.IsMatch(Peek, @"^~?[<>=]"))
                return left is long n ? n != 0 : left is Version v ? v != new Version(0, 0) : !string.IsNullOrEmpty((string)left);
            var op = tokens[position++];
            return Compare(left, op, Operand());
        }

        private object Operand()
        {
            var token = tokens[position++];
            if (token.StartsWith("\"")) return token.Trim('"');
            if (token.StartsWith("v") && Regex.IsMatch(token, @"^v\d")) return new Version(token.Substring(1) + (token.Contains(".") ? "" : ".0"));
            if (Regex.IsMatch(token, @"^-?\d+$")) return long.Parse(token);
            return variables.TryGetValue(token, out var value) ? value : null;
        }

        private static bool Compare(object left, string op, object right)
        {
            var ignoreCase = op.StartsWith("~");
            op = op.TrimStart('~');
            int order;
            if (left is string ls && right is long) left = long.TryParse(ls, out var ln) ? (object)ln : left;
            if (right is string rs && left is long) right = long.TryParse(rs, out var rn) ? (object)rn : right;
            if (left is long a && right is long b)
                order = a.CompareTo(b);
            else if (left is Version va && right is Version vb)
                order = va.CompareTo(vb);
            else
            {
                var l = left?.ToString() ?? string.Empty;
                var r = right?.ToString() ?? string.Empty;
                var comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
                if (op == "><") return l.IndexOf(r, comparison) >= 0;
                if (op == "<<") return l.StartsWith(r, comparison);
                if (op == ">>") return l.EndsWith(r, comparison);
                order = string.Compare(l, r, comparison);
            }
            switch (op)
            {
                case "=": return order == 0;
                case "<>": return order != 0;
                case "<": return order < 0;
                case ">": return order > 0;
                case "<=": return order <= 0;
                case ">=": return order >= 0;
                default: return false;
            }
        }
    }
}
