namespace Evvedor.Ui.HtmlConverter
{
    /// <summary>
    /// Defines Lexical token types to read html tags.
    /// </summary>
    internal enum HtmlTokenType
    {
        /// <summary>
        /// Represents the beginning of an opening tag such as '&lt;p'.
        /// </summary>
        OpeningTagStart,

        /// <summary>
        /// Represents the beginning of a closing tag such as '&lt;/p'.
        /// </summary>
        ClosingTagStart,

        /// <summary>
        /// Represents an ending of either an opening or closing tag.
        /// This value is also returned when ending of an empty tag ('/&gt;') is found
        /// without beginning. Empty tag should return 'EmptyTagEnd' token type.
        /// </summary>
        TagEnd,

        /// <summary>
        /// Represents an ending of an empty tag such as '/&gt;'.
        /// </summary>
        EmptyTagEnd,

        /// <summary>
        /// Represents '=' character.
        /// </summary>
        EqualSign,

        /// <summary>
        /// Represents an html name for tag or attribute.
        /// </summary>
        Name,

        /// <summary>
        /// Represents some generic value for an attribute.
        /// </summary>
        Atom,

        /// <summary>
        /// Represents a text range.
        /// </summary>
        Text,

        /// <summary>
        /// Represents html comment.
        /// </summary>
        Comment,

        /// <summary>
        /// Represents the end of source html string.
        /// </summary>
        Eof,
    }
}
