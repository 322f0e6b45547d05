/*
 * Converts HTML to XAML in one pass. A regex splits the input into tags and text, and a stack of
 * open elements mirrors what the XmlWriter has started, so every start is closed in order even
 * when the HTML nests badly or leaves tags open. Block tags first close back to the nearest
 * container, inline content gets a Paragraph opened for it, and whatever is still open is closed
 * at the end.
 */
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using System.Xml;

namespace JALBERIO.Setup.Stick.Helpers
{
    /// <summary>
    /// Turns the simple HTML of a conditional message (p, div, h1-h6, ul, ol, li, b, strong, i, em,
    /// u, span, a, br) into FlowDocument XAML; unknown tags are dropped, their text kept.
    /// </summary>
    public static class HtmlToXamlConverter
    {
        private const string XamlNamespace = "http://schemas.microsoft.com/winfx/2006/xaml/presentation";
        /// <summary>
        /// Group 1 is the closing slash, group 2 the tag name, group 3 the attributes, and group 4
        /// a text run. A "&lt;" not followed by a word character starts no match and is dropped: "a
        /// &lt; b" yields the runs "a " and " b".
        /// </summary>
        private static readonly Regex Token = new Regex(@"<(/?)(\w+)([^>]*?)/?>|([^<]+)", RegexOptions.Compiled);
        /// <summary>
        /// Only a quoted href value is taken.
        /// </summary>
        private static readonly Regex Href = new Regex(@"href\s*=\s*[""']([^""']*)[""']", RegexOptions.IgnoreCase);
        private static readonly Dictionary<string, string> Inlines = new Dictionary<string, string>
        {
            { "b", "Bold" }, { "strong", "Bold" }, { "i", "Italic" }, { "em", "Italic" }, { "u", "Underline" }, { "span", "Span" }, { "a", "Hyperlink" }
        };

        /// <summary>
        /// With asFlowDocument false, the root is a Section that can be placed inside an existing
        /// document.
        /// </summary>
        public static string ConvertHtmlToXaml(string htmlString, bool asFlowDocument)
        {
            var output = new StringWriter();
            var xaml = XmlWriter.Create(output, new XmlWriterSettings { OmitXmlDeclaration = true });
            // Each entry: the HTML tag that opened it (null when implied) and the XAML element.
            var open = new Stack<KeyValuePair<string, string>>();
            // The root carries a null tag, so no closing HTML tag can ever match and pop it.
            Open(xaml, open, null, asFlowDocument ? "FlowDocument" : "Section");

            foreach (Match token in Token.Matches(htmlString ?? string.Empty))
            {
                // Lower-cased so that <B> and <b> are handled alike. It is empty for text tokens.
                var tag = token.Groups[2].Value.ToLowerInvariant();
                if (token.Groups[4].Success)
                {
                    // Entities are decoded first, then whitespace runs collapse to one space:
                    // "a&amp;\r\n  b" becomes "a& b".
                    var text = Regex.Replace(WebUtility.HtmlDecode(token.Groups[4].Value), @"[ \t\r\n]+", " ");
                    // Whitespace-only text directly inside a container is dropped, so the line
                    // breaks between block tags do not create empty paragraphs.
                    if (text.Trim().Length == 0 && IsContainer(open.Peek().Value))
                        continue;
                    EnsureParagraph(xaml, open);
                    xaml.WriteElementString("Run", XamlNamespace, text);
                }
                else if (token.Groups[1].Value == "/")
                {
                    // A closing tag with no open match is ignored. Otherwise everything above the
                    // match is closed with it, implied elements included: "<b><i>x</b>" closes
                    // both the Italic and the Bold.
                    if (open.Count > 1 && new List<KeyValuePair<string, string>>(open).Exists(x => x.Key == tag))
                        while (Close(xaml, open) != tag) { }
                }
                else if (tag == "br")
                {
                    // LineBreak is an inline element, so it also needs a paragraph.
                    EnsureParagraph(xaml, open);
                    xaml.WriteElementString("LineBreak", XamlNamespace, null);
                }
                else if (Inlines.ContainsKey(tag))
                {
                    // An inline never sits directly in a container, so "<b>x</b>" at the top
                    // yields Paragraph, then Bold, then Run.
                    EnsureParagraph(xaml, open);
                    Open(xaml, open, tag, Inlines[tag]);
                    // NavigateUri is written straight after Open, before any child; XmlWriter
                    // allows attributes only there.
                    var href = Href.Match(token.Groups[3].Value);
                    if (tag == "a" && href.Success)
                        xaml.WriteAttributeString("NavigateUri", href.Groups[1].Value);
                }
                else if (tag == "ul" || tag == "ol")
                {
                    // A List cannot sit inside a Paragraph or an inline, so those are closed
                    // first.
                    CloseToContainer(xaml, open);
                    Open(xaml, open, tag, "List");
                    xaml.WriteAttributeString("MarkerStyle", tag == "ul" ? "Disc" : "Decimal");
                }
                else if (tag == "li")
                {
                    // Closes inlines and paragraphs up to the enclosing List or container. An li
                    // with no List above it gets an implied List with no MarkerStyle.
                    while (open.Peek().Value != "List" && !IsContainer(open.Peek().Value))
                        Close(xaml, open);
                    if (open.Peek().Value != "List")
                        Open(xaml, open, null, "List");
                    Open(xaml, open, tag, "ListItem");
                }
                else if (tag == "p" || tag == "div" || Regex.IsMatch(tag, "^h[1-6]$"))
                {
                    // Headings become bold paragraphs; the heading level sets no size.
                    CloseToContainer(xaml, open);
                    Open(xaml, open, tag, "Paragraph");
                    if (tag[0] == 'h')
                        xaml.WriteAttributeString("FontWeight", "Bold");
                }
            }

            // Closes every remaining element, the root included, so the written XAML is well
            // formed.
            while (open.Count > 0)
                Close(xaml, open);
            // Flush pushes the writer's buffered text into the StringWriter before it is read.
            xaml.Flush();
            return output.ToString();
        }

        /// <summary>
        /// Elements that take block children. List is not one of them, so inline content placed in
        /// a List first gets its own ListItem.
        /// </summary>
        private static bool IsContainer(string element) => element == "FlowDocument" || element == "Section" || element == "ListItem";

        private static void Open(XmlWriter xaml, Stack<KeyValuePair<string, string>> open, string tag, string element)
        {
            xaml.WriteStartElement(element, XamlNamespace);
            open.Push(new KeyValuePair<string, string>(tag, element));
        }

        /// <summary>
        /// Returns the HTML tag of the closed entry (null for implied ones); the closing-tag loop
        /// compares it.
        /// </summary>
        private static string Close(XmlWriter xaml, Stack<KeyValuePair<string, string>> open)
        {
            xaml.WriteEndElement();
            return open.Pop().Key;
        }

        private static void CloseToContainer(XmlWriter xaml, Stack<KeyValuePair<string, string>> open)
        {
            while (!IsContainer(open.Peek().Value))
                Close(xaml, open);
        }

        /// <summary>
        /// Inline content needs a paragraph; one is implied inside a document, section or list item.
        /// </summary>
        private static void EnsureParagraph(XmlWriter xaml, Stack<KeyValuePair<string, string>> open)
        {
            // In a List, a ListItem is opened and then a Paragraph inside it. Inside a Paragraph
            // or an inline, nothing is opened.
            if (open.Peek().Value == "List")
                Open(xaml, open, null, "ListItem");
            if (IsContainer(open.Peek().Value))
                Open(xaml, open, null, "Paragraph");
        }
    }
}
