/*
 * Hashes every byte written while passing the same bytes on to an inner stream. Callers write,
 * then call Hash once to finish and read the digest. Disposing closes the inner stream unless
 * leaveOpen was set.
 */
namespace SolreTra.Tools.Useful.IO
{
    using System.IO;
    using System.Security.Cryptography;

    /// <summary>
    /// A write-only stream that hashes the bytes written to it and passes them on to another stream.
    /// </summary>
    public class HashStream : Stream
    {
        private readonly Stream inner;
        private readonly HashAlgorithm algorithm;
        private readonly bool leaveOpen;

        public HashStream(Stream inner, HashAlgorithm algorithm, bool leaveOpen)
        {
            this.inner = inner;
            this.algorithm = algorithm;
            this.leaveOpen = leaveOpen;
            // Initialize resets the algorithm, so hashing starts fresh even if the instance was
            // used before.
            this.algorithm.Initialize();
        }

        public override bool CanRead => false;

        public override bool CanSeek => false;

        public override bool CanWrite => true;

        public override long Length => throw new System.NotSupportedException();

        public override long Position { get => throw new System.NotSupportedException(); set => throw new System.NotSupportedException(); }

        /// <summary>
        /// Ends the hashing and gives the hash of all bytes written.
        /// </summary>
        public byte[] Hash()
        {
            // Finishing with an empty block leaves the hash over exactly the written bytes, so
            // Hash belongs after the last write.
            this.algorithm.TransformFinalBlock(new byte[0], 0, 0);
            return this.algorithm.Hash;
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            // The bytes are hashed before they are forwarded, so if the inner write throws, the
            // hash already includes them. The null output buffer means nothing is copied out.
            this.algorithm.TransformBlock(buffer, offset, count, null, 0);
            this.inner.Write(buffer, offset, count);
        }

        public override void Flush() => this.inner.Flush();

        public override int Read(byte[] buffer, int offset, int count) => throw new System.NotSupportedException();

        public override long Seek(long offset, SeekOrigin origin) => throw new System.NotSupportedException();

        public override void SetLength(long value) => throw new System.NotSupportedException();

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
