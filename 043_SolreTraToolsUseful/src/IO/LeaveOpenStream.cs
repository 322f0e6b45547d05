/*
 * Forwards every read, write, seek and property to an inner stream but never disposes it. Code
 * that disposes this wrapper leaves the inner stream open for further use.
 */
namespace SolreTra.Tools.Useful.IO
{
    using System.IO;

    /// <summary>
    /// A stream that passes everything to another stream but does not close it when disposed.
    /// </summary>
    public class LeaveOpenStream : Stream
    {
        private readonly Stream inner;

        public LeaveOpenStream(Stream inner)
        {
            this.inner = inner;
        }

        public override bool CanRead => this.inner.CanRead;

        public override bool CanSeek => this.inner.CanSeek;

        public override bool CanWrite => this.inner.CanWrite;

        public override long Length => this.inner.Length;

        public override long Position { get => this.inner.Position; set => this.inner.Position = value; }

        public override void Flush() => this.inner.Flush();

        public override int Read(byte[] buffer, int offset, int count) => this.inner.Read(buffer, offset, count);

        public override long Seek(long offset, SeekOrigin origin) => this.inner.Seek(offset, origin);

        public override void SetLength(long value) => this.inner.SetLength(value);

        public override void Write(byte[] buffer, int offset, int count) => this.inner.Write(buffer, offset, count);

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Disposing only flushes, so written data reaches the inner stream while the inner
                // stream itself stays open.
                this.inner.Flush();
            }

            base.Dispose(disposing);
        }
    }
}
