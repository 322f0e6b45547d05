/*
 * Turns license-file text into a LicenseCapabilitySet. Parse runs LicenseFileTokenizer over the
 * source and then applies the CapabilitySet grammar. Each capability is written as name '='
 * requirement ';'. A requirement is the word disabled, '*', or an OR of AND groups built from
 * license identifiers and parenthesised sub-requirements. The parsers are static properties whose
 * initializers run in declaration order. TerminalExpression and ParenthesisExpression therefore
 * reach later or recursive rules through Parse.Ref, which reads the property only when parsing,
 * not while it is still null.
 */
using Superpower;
using Superpower.Model;
using Superpower.Parsers;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Linq;

namespace SolreTra.Tools.Packaging.Licensing.LicenseFile
    {
        internal class LicenseFileParser
        {
            // Used to handle escape sequences.
            private static string UnescapeString(string s)
            {
                // Cuts off the first and last characters, which are the quotes the tokenizer keeps
                // in the token span, and turns each doubled quote of that same kind into one. For
                // example, 'it''s' becomes it's. The tokenizer guarantees at least two characters.
                return (s[0] == '\'') ? s.Substring(1, s.Length - 2).Replace("''", "'") : s.Substring(1, s.Length - 2).Replace("\"\"", "\"");
            }

            #region Identifiers

            private static TokenListParser<LicenseFileToken, string> DoubleString { get; } = Token
                .EqualTo(LicenseFileToken.DoubleQuoteString)
                .Select(
                    (doubleString) =>
                    {
                        return UnescapeString(doubleString.ToStringValue());
                    });

            private static TokenListParser<LicenseFileToken, string> SingleString { get; } = Token
                .EqualTo(LicenseFileToken.SingleQuoteString)
                .Select(
                    (singleString) =>
                    {
                        return UnescapeString(singleString.ToStringValue());
                    });

            private static TokenListParser<LicenseFileToken, string> AnyString { get; } = DoubleString.Or(SingleString);
            #endregion

            #region License Requirement Expressions

            private static TokenListParser<LicenseFileToken, LicenseExpression> LicenseNotRequired { get; } = Token
                .EqualTo(LicenseFileToken.Asterisk)
                .Select(
                    (asterisk) =>
                    {
                        return (LicenseExpression)new LicenseNotRequiredExpression();
                    });

            /// <summary>
            /// Matches type:name@version, as in 'tech':'FEC-2611-0'@'1.x', giving
            /// LicenseRequirement("tech", "FEC-2611-0", "1.x"). The divider tokens are matched and
            /// then dropped.
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseExpression> LicenseIdentifierWithLicenseType { get; } = AnyString
                .SelectMany((licenseType) => Token.EqualTo(LicenseFileToken.Colon),
                    (licenseType, licenseTypeToLicenseDivider) => new { licenseType, licenseTypeToLicenseDivider })
                .SelectMany((a) => AnyString,
                    (a, licenseName) => new { a.licenseType, a.licenseTypeToLicenseDivider, licenseName })
                .SelectMany((a) => Token.EqualTo(LicenseFileToken.At),
                    (a, licenseNameToVersionDivider) => new { a.licenseType, a.licenseTypeToLicenseDivider, a.licenseName, licenseNameToVersionDivider })
                .SelectMany((a) => AnyString,
                    (a, version) => (LicenseExpression)new LicenseRequirementExpression(new LicenseRequirement(a.licenseType, a.licenseName, version)));

            /// <summary>
            /// Matches name@version with no type, using the two-argument LicenseRequirement
            /// constructor.
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseExpression> LicenseIdentifierWithoutLicenseType { get; } = AnyString
                .SelectMany((licenseName) => Token.EqualTo(LicenseFileToken.At),
                    (licenseName, licenseNameToVersionDivider) => new { licenseName, licenseNameToVersionDivider })
                .SelectMany((a) => AnyString,
                    (a, version) => (LicenseExpression)new LicenseRequirementExpression(new LicenseRequirement(a.licenseName, version)));

            /// <summary>
            /// Both forms start with a string, so Try is needed. For 'FEC'@'1.x' the typed form
            /// consumes 'FEC' and then finds '@' instead of ':'. Try rewinds the input so the
            /// untyped form can start again from 'FEC'; without it the failure would be final.
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseExpression> LicenseIdentifier { get; } = LicenseIdentifierWithLicenseType
                .Try()
                .Or(LicenseIdentifierWithoutLicenseType);

            private static TokenListParser<LicenseFileToken, LicenseExpression> TerminalExpression { get; } = LicenseIdentifier.Try()
                .Or(Superpower.Parse.Ref(() => ParenthesisExpression));

            /// <summary>
            /// Chain folds left to right. For a &amp; b &amp; c it first builds And(a, b). The left
            /// side is then already an AND, so its Expressions are concatenated with c, giving a
            /// flat And(a, b, c) rather than a nested one. This flattening also applies when the
            /// left operand came from a parenthesised AND.
            /// </summary>
            public static TokenListParser<LicenseFileToken, LicenseExpression> AndExpression { get; } = Superpower.Parse.Chain(
                Token.EqualTo(LicenseFileToken.And),
                TerminalExpression,
                (_, leftExpression, rightExpression) => leftExpression is AndLicenseConditionExpression leftAnd ?
                    (LicenseExpression)new AndLicenseConditionExpression(leftAnd.Expressions.Concat<LicenseExpression>(rightExpression)) :
                    (LicenseExpression)new AndLicenseConditionExpression(new LicenseExpression[] { leftExpression, rightExpression }));

            /// <summary>
            /// The operands are AndExpressions, so '&amp;' binds tighter than '|'. For example, a |
            /// b &amp; c becomes Or(a, And(b, c)).
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseExpression> OrExpression { get; } = Superpower.Parse.Chain(
                Token.EqualTo(LicenseFileToken.Or),
                AndExpression,
                (_, leftExpression, rightExpression) => leftExpression is OrLicenseConditionExpression leftOr ?
                    (LicenseExpression)new OrLicenseConditionExpression(leftOr.Expressions.Concat<LicenseExpression>(rightExpression)) :
                    (LicenseExpression)new OrLicenseConditionExpression(new LicenseExpression[] { leftExpression, rightExpression }));

            /// <summary>
            /// Inside the parentheses any requirement form is allowed, including disabled and '*'.
            /// The inner expression is returned without a wrapper node.
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseExpression> ParenthesisExpression { get; } = Token
                .EqualTo(LicenseFileToken.LeftParenthesis)
                .SelectMany((opening) => Superpower.Parse.Ref(() => LicenseRequirementsExpression),
                    (opening, expr) => new { opening, expr })
                .SelectMany((a) => Token.EqualTo(LicenseFileToken.RightParenthesis),
                    (a, closing) => a.expr);
            #endregion

            #region Capability Requirements

            /// <summary>
            /// Matches only an Identifier token whose text is exactly disabled.
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseExpression> DisabledExpression { get; } = Token
                .EqualToValue(LicenseFileToken.Identifier, "disabled")
                .Select(
                    (disabled) =>
                    {
                        return (LicenseExpression)new DisabledCapabilityExpression();
                    });

            /// <summary>
            /// Tried in order: disabled, then '*', then a boolean expression. Try lets a failed
            /// alternative rewind before the next one starts.
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseExpression> LicenseRequirementsExpression { get; } = DisabledExpression.Try()
                .Or(LicenseNotRequired.Try()
                .Or(OrExpression));

            /// <summary>
            /// For example, upload=*; yields LicenseCapability("upload",
            /// LicenseNotRequiredExpression). A missing ';' makes the whole capability fail.
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseCapability> Capability { get; } = Token
                .EqualTo(LicenseFileToken.Identifier)
                .Select(
                    (c) =>
                    {
                        return c.ToStringValue();
                    })
                .SelectMany((capabilityName) => Token.EqualTo(LicenseFileToken.Equals),
                    (capabilityName, divider) => new { capabilityName, divider })
                .SelectMany((a) => LicenseRequirementsExpression,
                    (a, licenseRequirement) => new { a.capabilityName, licenseRequirement })
                .SelectMany((a) => Token.EqualTo(LicenseFileToken.Semicolon),
                    (a, final) => new LicenseCapability(a.capabilityName, a.licenseRequirement));
            #endregion

            /// <summary>
            /// Many accepts zero capabilities, so empty or whitespace-only text gives an empty set.
            /// AtEnd makes leftover tokens a failure instead of ignoring them.
            /// </summary>
            private static TokenListParser<LicenseFileToken, LicenseCapabilitySet> CapabilitySet { get; } = Capability.Many()
                .AtEnd()
                .Select(
                    (capabilities) => new LicenseCapabilitySet(capabilities));

            public static LicenseCapabilitySet Parse(string source)
            {
                var tokens = LicenseFileTokenizer.Instance.Tokenize(source);

                var r = CapabilitySet(tokens);
                // A failed parse becomes an ArgumentException whose message includes the parse
                // result text, which carries Superpower's error description.
                var capabilities = r.HasValue ? r.Value : throw new ArgumentException("Invalid license file: " + r.ToString(), nameof(source));

                return capabilities;
            }
        }
    }
