/*
 * Kinds of token that LicenseFileTokenizer produces and LicenseFileParser consumes. Each Token
 * attribute gives a description and an example, which Superpower uses when it renders "expected"
 * messages for parse errors. Most kinds are single punctuation characters. Only Identifier and the
 * two quoted-string kinds carry text that the parser reads.
 */
using Superpower.Display;

namespace SolreTra.Tools.Packaging.Licensing.LicenseFile
{
    internal enum LicenseFileToken
    {
        /// <summary>
        /// Used for capability names and for the keyword disabled; license names, types and
        /// versions must be quoted.
        /// </summary>
        [Token(Description = "A string of characters not in quotes.", Example = "download")]
        Identifier,

        [Token(Description = "A string of characters inside of double quotes.", Example = "\"technician\"")]
        DoubleQuoteString,

        [Token(Description = "A string of characters inside of single quotes.", Example = "'technician'")]
        SingleQuoteString,

        [Token(Description = "The ':' character. Used as a divider between a license type and it's license feature name.", Example = "'license-type':'name'@'1.x'")]
        Colon,

        [Token(Description = "The '@' character. Used as a divider between a license feature name and its version.", Example = "'license-type':'name'@'1.x'")]
        At,

        [Token(Description = "The '=' character. Used as a divider between the license capability name and the license requirements expression.", Example = "download='tech':'FEC-2611-0'@'1.x';")]
        Equals,

        /// <summary>
        /// Lower precedence than '&amp;' in the parser, so parentheses are needed to group OR
        /// inside AND.
        /// </summary>
        [Token(Description = "The '|' character. Used to indicate a logical OR relationship between two license requirement expressions.", Example = "download='FEC-2611-0'@'1.x' | 'FEC-2610-0'@'1.x';")]
        Or,

        [Token(Description = "The '&' character. Used to indicate a logical AND relationship between two license requirement expressions.", Example = "download='FEC-2611-0'@'1.x' & 'FEC-2610-0'@'1.x';")]
        And,

        [Token(Description = "The '(' character. Used to indicate the start of a license requirement expression.", Example = "download=('FEC-2611-0'@'1.x' | 'FEC-2610-0'@'1.x') & 'SCT'@'11.x';")]
        LeftParenthesis,

        [Token(Description = "The ')' character. Used to indicate the end of a license requirement expression.", Example = "download=('FEC-2611-0'@'1.x' | 'FEC-2610-0'@'1.x') & 'SCT'@'11.x';")]
        RightParenthesis,

        [Token(Description = "The ';' character. Used to indicate the end of a capability definition.", Example = "download='FEC-2611-0'@'1.x'; upload='FEC-2611-0'@'1.x';")]
        Semicolon,

        /// <summary>
        /// Valid only as a whole requirement or inside parentheses, not as an operand of '&amp;' or
        /// '|'.
        /// </summary>
        [Token(Description = "The '*' character. Used to indicate that a capability requires no license.", Example = "upload=*;")]
        Asterisk
    }
}
