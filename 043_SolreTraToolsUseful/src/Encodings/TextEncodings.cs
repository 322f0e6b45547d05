namespace SolreTra.Tools.Useful.Encodings
{
    using System.Text;

    /// <summary>
    /// Text encodings used when reading and writing files.
    /// </summary>
    public static class TextEncodings
    {
        /// <summary>
        /// UTF-8 that writes no byte order mark.
        /// </summary>
        public static readonly Encoding UTF8WithoutByteOrderMark = new UTF8Encoding(false);
    }
}
