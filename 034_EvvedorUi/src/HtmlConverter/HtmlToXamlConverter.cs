/*
 * Tokenizes the HTML with one regex and walks the tokens in order. It keeps a stack of open inline
 * elements, a flag for an open paragraph, and the opening tag to use for the next paragraph. Text
 * opens a paragraph only when needed. Block tags close the current paragraph and may style the
 * next one. At the end, everything still open is closed, and the result is wrapped in a
 * FlowDocument or Section root in the WPF namespace.
 */
namespace Evvedor.Ui.HtmlConverter
{
    using System.Collections.Generic;
    using System.Net;
    using System.Security;
    using System.Text;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Turns the HTML of a marketing note into the XAML of a FlowDocument: block tags become
    /// paragraphs (headings bold and larger, list items with a bullet), b/strong, i/em, u and
    /// a become Bold, Italic, Underline and Hyperlink, br a LineBreak; other tags keep only their text.
    /// </summary>
    public static class HtmlToXamlConverter
    {
        private const string XamlNamespace = "http://schemas.microsoft.com/winfx/2006/xaml/presentation";

        /// <summary>
        /// The alternatives are tried in order: comments, script or style elements together with
        /// their content, declarations, tags, runs of text, then a lone "&lt;". For a tag, group 2
        /// is the closing slash, group 3 the name, group 4 the attributes and group 5 the
        /// self-closing slash.
        /// </summary>
        private static readonly Regex Tokens = new Regex(
            @"<!--.*?-->|<(script|style)\b.*?</\1\s*>|<!.*?>|<(/?)([a-zA-Z][a-zA-Z0-9]*)([^>]*?)(/?)>|[^<]+|<",
            RegexOptions.Singleline | RegexOptions.IgnoreCase);

        /// <summary>
        /// The value may be double-quoted, single-quoted or unquoted. Only one of groups 1 to 3
        /// matches, so joining all three gives the value.
        /// </summary>
        private static readonly Regex Href = new Regex("href\\s*=\\s*(?:\"([^\"]*)\"|'([^']*)'|([^\\s>]+))", RegexOptions.IgnoreCase);

        private static readonly HashSet<string> BlockTags = new HashSet<string>
        {
            "p", "div", "h1", "h2", "h3", "h4", "h5", "h6", "li", "ul", "ol", "tr", "table", "blockquote", "section", "article", "header", "footer", "body", "html"
        };

        private static readonly Dictionary<string, string> InlineTags = new Dictionary<string, string>
        {
            { "b", "Bold" }, { "strong", "Bold" }, { "i", "Italic" }, { "em", "Italic" }, { "u", "Underline" }, { "a", "Hyperlink" }
        };

        public static string ConvertHtmlToXaml(string htmlString, bool asFlowDocument)
        {
            var xaml = new StringBuilder();
            var inlines = new Stack<string>();
            bool paragraphOpen = false;
            // The heading or bullet style is kept here until text arrives, so an empty block
            // leaves no styled paragraph.
            string nextParagraph = "<Paragraph>";

            void CloseParagraph()
            {
                // Inline elements are closed before the paragraph so the XAML stays well nested.
                // An unclosed b or i never carries over into the next paragraph.
                while (inlines.Count > 0)
                {
                    xaml.Append("</").Append(inlines.Pop()).Append('>');
                }
                if (paragraphOpen)
                {
                    xaml.Append("</Paragraph>");
                    paragraphOpen = false;
                }
                // The reset makes a heading or bullet style apply to one paragraph only.
                nextParagraph = "<Paragraph>";
            }

            void OpenParagraph()
            {
                if (!paragraphOpen)
                {
                    xaml.Append(nextParagraph);
                    paragraphOpen = true;
                }
            }

            foreach (Match token in Tokens.Matches(htmlString ?? string.Empty))
            {
                string name = token.Groups[3].Value.ToLowerInvariant();
                bool closing = token.Groups[2].Value == "/";
                if (name.Length == 0)
                {
                    // A lone "<" has no tag name. It falls through as text and is escaped to &lt;.
                    if (token.Value.StartsWith("<") && token.Value != "<")
                    {
                        continue; // comment, script, style or declaration
                    }
                    // Entities are decoded first, then each run of whitespace collapses to a
                    // single space.
                    string text = Regex.Replace(WebUtility.HtmlDecode(token.Value), @"\s+", " ");
                    // Whitespace-only text between blocks is dropped. Inside an open paragraph it
                    // is kept, so words split by inline tags stay separated.
                    if (text.Trim().Length > 0 || paragraphOpen)
                    {
                        OpenParagraph();
                        xaml.Append(SecurityElement.Escape(text));
                    }
                }
                else if (name == "br")
                {
                    OpenParagraph();
                    xaml.Append("<LineBreak />");
                }
                else if (BlockTags.Contains(name))
                {
                    CloseParagraph();
                    if (!closing && name.Length == 2 && name[0] == 'h' && char.IsDigit(name[1]))
                    {
                        // The font size shrinks by 2 per heading level: h1 gives 22, h3 gives 18,
                        // h6 gives 12.
                        nextParagraph = string.Format("<Paragraph FontWeight=\"Bold\" FontSize=\"{0}\">", 24 - (2 * (name[1] - '0')));
                    }
                    else if (!closing && name == "li")
                    {
                        nextParagraph = "<Paragraph>\u2022 ";
                    }
                }
                else if (InlineTags.TryGetValue(name, out string element))
                {
                    if (closing)
                    {
                        // A closing tag with no matching open element is ignored. Otherwise the
                        // stack is popped down to the match, closing any inner elements too: in
                        // <b><i>x</b>, Italic closes and then Bold.
                        if (inlines.Contains(element))
                        {
                            string popped;
                            do
                            {
                                popped = inlines.Pop();
                                xaml.Append("</").Append(popped).Append('>');
                            }
                            while (popped != element);
                        }
                    }
                    else if (token.Groups[5].Value != "/")
                    {
                        // Self-closing inline tags such as <b/> produce nothing.
                        OpenParagraph();
                        xaml.Append('<').Append(element);
                        Match href = Href.Match(token.Groups[4].Value);
                        if (element == "Hyperlink" && href.Success)
                        {
                            string uri = WebUtility.HtmlDecode(href.Groups[1].Value + href.Groups[2].Value + href.Groups[3].Value);
                            // Only a well-formed absolute URI becomes NavigateUri. Any other href
                            // leaves a Hyperlink with no target.
                            if (System.Uri.IsWellFormedUriString(uri, System.UriKind.Absolute))
                            {
                                xaml.Append(" NavigateUri=\"").Append(SecurityElement.Escape(uri)).Append('"');
                            }
                        }
                        xaml.Append('>');
                        inlines.Push(element);
                    }
                }
            }
            // Closes any inline elements and any paragraph still open when the input ends.
            CloseParagraph();

            string root = asFlowDocument ? "FlowDocument" : "Section";
            // The root is a FlowDocument when asFlowDocument is true, otherwise a Section that can
            // be placed inside another document.
            return string.Format("<{0} xmlns=\"{1}\">{2}</{0}>", root, XamlNamespace, xaml);
        }
    }
}
