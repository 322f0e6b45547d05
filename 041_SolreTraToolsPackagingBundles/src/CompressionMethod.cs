namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// Supported zlib compression methods.
    /// </summary>
    public enum CompressionMethod : int
    {
        /// <summary>
        /// Do not compress.
        /// </summary>
        None,
        /// <summary>
        /// Use the DEFLATE algorithm for compression.
        /// </summary>
        Deflate,
        /// <summary>
        /// Use the gzip wrapped DEFLATE algorithm for compression.
        /// </summary>
        GZip
    }
}
