/*
 * Splits license-file text into LicenseFileToken values and drops whitespace between tokens.
 * Single punctuation characters each map to their own kind. Quoted strings allow an embedded quote
 * of the same kind by doubling it. Any other run of characters outside the excluded set becomes an
 * Identifier. The token spans keep their quotes, and LicenseFileParser removes them later.
 */
using Superpower;
using Superpower.Model;
using Superpower.Parsers;
using Superpower.Tokenizers;

namespace SolreTra.Tools.Packaging.Licensing.LicenseFile
{
    internal class LicenseFileTokenizer
    {
        /// <summary>
        /// Inside the quotes each step first tries a doubled quote as an escape. Try rewinds when
        /// only a single quote follows, so that quote ends the loop and is taken as the closing
        /// quote. For example, "a""b" is one token. The empty string "" also matches, because the
        /// loop takes zero steps.
        /// </summary>
        private static TextParser<Unit> DoubleQuoteString { get; } = from openingDoubleQuote in Character.EqualTo('"')
                                                                    from text in Span.EqualTo("\"\"").Value(Unit.Value)
                                                                                  .Try()
                                                                                  .Or(Character.Except('"').Value(Unit.Value))
                                                                                  .IgnoreMany()
                                                                    from closingDoubleQuote in Character.EqualTo('"')
                                                                    select Unit.Value;

        /// <summary>
        /// Same rule as DoubleQuoteString, using the single quote and '' as its escape.
        /// </summary>
        private static TextParser<Unit> SingleQuoteString { get; } = from openingDoubleQuote in Character.EqualTo('\'')
                                                                    from text in Span.EqualTo("''").Value(Unit.Value)
                                                                                  .Try()
                                                                                  .Or(Character.Except('\'').Value(Unit.Value))
                                                                                  .IgnoreMany()
                                                                    from closingDoubleQuote in Character.EqualTo('\'')
                                                                    select Unit.Value;

        public static Tokenizer<LicenseFileToken> Instance { get; } = new TokenizerBuilder<LicenseFileToken>()
            .Ignore(Span.WhiteSpace)
            .Match(Character.EqualTo('('), LicenseFileToken.LeftParenthesis)
            .Match(Character.EqualTo(')'), LicenseFileToken.RightParenthesis)
            .Match(Character.EqualTo(':'), LicenseFileToken.Colon)
            .Match(Character.EqualTo('@'), LicenseFileToken.At)
            .Match(Character.EqualTo('='), LicenseFileToken.Equals)
            .Match(Character.EqualTo('|'), LicenseFileToken.Or)
            .Match(Character.EqualTo('&'), LicenseFileToken.And)
            .Match(Character.EqualTo(';'), LicenseFileToken.Semicolon)
            .Match(Character.EqualTo('*'), LicenseFileToken.Asterisk)
            .Match(DoubleQuoteString, LicenseFileToken.DoubleQuoteString)
            .Match(SingleQuoteString, LicenseFileToken.SingleQuoteString)
            .Match(Character.ExceptIn(';', '\'', '"', '=', ' ', '\r', '\n', '\t').Many(), LicenseFileToken.Identifier)
            .Build();
    }
}
