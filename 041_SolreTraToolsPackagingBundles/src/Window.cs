using System;
using System.IO;
using System.IO.Compression;
using SolreTra.Tools.Useful.IO;

namespace SolreTra.Tools.Packaging.Bundles
{
    /// <summary>
    /// Represents a range into an outer stream.
    /// </summary>
    public class Window
    {
        /// <summary>
        /// Gets or sets the callback to the method to open the bundle stream.
        /// </summary>
        private Func<Stream> OpenBundleStreamCallback { get; set; }

        /// <summary>
        /// Gets or sets the position of the underlying stream.
        /// </summary>
        private long Position { get; set; }
        
        /// <summary>
        /// Gets the length of the file window.
        /// </summary>
        public long Length { get; private set; }

        internal CompressionMethod Compression { get; private set; }

        /// <summary>
        /// Constructs the <see cref="Window"/> object with the specified parameters.
        /// </summary>
        /// <param name="position">The 0-indexed position within the parent stream.</param>
        /// <param name="length">The length in bytes of the window.</param>
        /// <param name="openBundleStreamCallback">The callback to invoke to open the bundle stream.</param>
        public Window(Func<Stream> openBundleStreamCallback, long position, long length, CompressionMethod compressionMethod)
        {
            this.Position = position;
            this.Length = length;
            this.OpenBundleStreamCallback = openBundleStreamCallback;
            this.Compression = compressionMethod;
        }

        /// <summary>
        /// Opens the stream.
        /// </summary>
        /// <returns>A readonly stream of the contents.</returns>
        public Stream Open()
        {
            // Each call opens a fresh bundle stream through the callback, so several windows can
            // be read at once without sharing a position.
            WindowedStream windowedStream = new WindowedStream(this.OpenBundleStreamCallback.Invoke(), this.Position, this.Length, false);

            // Decompress the data when applicable.
            switch (this.Compression)
            {
                case CompressionMethod.Deflate:
                    // Length counts compressed bytes in the bundle, so the decompressed stream may
                    // yield more bytes than Length.
                    return new DeflateStream(windowedStream, CompressionMode.Decompress);
                case CompressionMethod.GZip:
                    return new GZipStream(windowedStream, CompressionMode.Decompress);
                case CompressionMethod.None:
                    return windowedStream;
                default:
                    // Disposing here releases the bundle stream just opened, since no caller
                    // receives it once the exception is thrown.
                    windowedStream.Dispose();
                    throw new InvalidDataException("Unknown compression algorithm in bundle.");
            }
        }

        /// <summary>
        /// Opens the compressed stream without decompression.
        /// </summary>
        /// <returns>A readonly compressed stream of the contents.</returns>
        public Stream OpenWithoutDecompression()
        {
            // Returns the stored bytes as they are, for copying an entry without decompressing and
            // compressing it again.
            return new WindowedStream(this.OpenBundleStreamCallback.Invoke(), this.Position, this.Length, false);
        }
    }
}
