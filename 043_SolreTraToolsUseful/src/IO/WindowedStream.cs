/*
 * Shows a fixed range of another stream as its own read-only stream, whose positions start at 0.
 * The window keeps its own position and moves the inner stream to start + position before every
 * read. Other users can therefore move the inner stream between reads without disturbing this
 * view.
 */
namespace SolreTra.Tools.Useful.IO
{
    using System;
    using System.IO;

    /// <summary>
    /// A read-only, seekable view of the range [start, start + length) of another seekable stream.
    /// </summary>
    public class WindowedStream : Stream
    {
        private readonly Stream inner;
        private readonly long start;
        private readonly long length;
        private readonly bool leaveOpen;
        private long position;

        public WindowedStream(Stream inner, long start, long length, bool leaveOpen)
        {
            this.inner = inner ?? throw new ArgumentNullException(nameof(inner));
            this.start = start;
            this.length = length;
            this.leaveOpen = leaveOpen;
        }

        public override bool CanRead => true;

        public override bool CanSeek => true;

        public override bool CanWrite => false;

        public override long Length => this.length;

        /// <summary>
        /// The position is stored unchecked. At or past length, Read returns 0.
        /// </summary>
        public override long Position { get => this.position; set => this.position = value; }

        public override void Flush()
        {
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            // For example, with length 100 and position 90, a request for 32 bytes reads at most
            // 10.
            long left = this.length - this.position;
            if (left <= 0)
            {
                return 0;
            }

            this.inner.Position = this.start + this.position;
            int read = this.inner.Read(buffer, offset, (int)Math.Min(count, left));
            this.position += read;
            return read;
        }

        public override long Seek(long offset, SeekOrigin origin)
        {
            switch (origin)
            {
                case SeekOrigin.Begin: this.position = offset; break;
                case SeekOrigin.Current: this.position += offset; break;
                // End, and any other origin, counts from the window's length, so Seek(-10, End) on
                // a 100-byte window gives 90.
                default: this.position = this.length + offset; break;
            }

            return this.position;
        }

        public override void SetLength(long value) => throw new NotSupportedException();

        public override void Write(byte[] buffer, int offset, int count) => throw new NotSupportedException();

        protected override void Dispose(bool disposing)
        {
            if (disposing && !this.leaveOpen)
            {
                this.inner.Dispose();
            }

            base.Dispose(disposing);
        }
    }
}
