/*
 * Presents an ordered list of streams as one forward-only, read-only stream. Read drains the
 * current component and then advances to the next, adding every byte returned to a running
 * position. Length is summed over all components on first use and cached. Seeking, writing and
 * setting the position or length all throw. Disposing the MultiStream disposes every component, so
 * it takes ownership of the list's streams.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace SolreTra.Garvevex.DataAccess.IO
{
    /// <summary>
    /// A stream that is composed of several component streams.
    /// All component streams other than the last one must be readable and of fixed length.
    /// The last stream may be variable length.
    /// </summary>
    public class MultiStream : Stream
    {
        private readonly IList<Stream> streams;
        /// <summary>
        /// Index of the next component to open; after construction it is 1 when the list is
        /// non-empty.
        /// </summary>
        private int index;
        private Stream currentStream;
        private long position;
        /// <summary>
        /// A value of -1 means the total length has not been computed yet.
        /// </summary>
        private long length = -1;

        public MultiStream(IList<Stream> streams)
        {
            if (streams == null)
            {
                throw new ArgumentNullException("streams");
            }

            this.streams = streams;

            if (streams.Count > 0)
            {
                currentStream = streams[index++];
            }
        }

        public override void Flush()
        {
            if (currentStream != null)
            {
                currentStream.Flush();
            }
        }

        public override long Seek(long offset, SeekOrigin origin)
        {
            throw new NotSupportedException("Stream is not seekable");
        }

        public override void SetLength(long value)
        {
            throw new NotSupportedException("Stream length is not settable");
        }

        /// <summary>
        /// Fills the request across component boundaries. For components of 3 and 5 bytes, reading
        /// 6 takes 3 from the first, advances, then takes 3 from the second and returns 6.
        /// </summary>
        public override int Read(byte[] buffer, int offset, int count)
        {
            int totalRead = 0;
            int currentOffset = offset;

            while (count > 0)
            {
                int read = currentStream.Read(buffer, currentOffset, count);
                totalRead += read;
                currentOffset += read;

                position += read;

                // Under the Stream contract, read never exceeds count, so count drops by what was
                // read. Any short read is treated as the end of the current component.
                if (read <= count)
                {
                    count -= read;
                }

                if (count > 0)
                {
                    // After the last component, it returns what was gathered so far. The last
                    // stream stays current, so later reads get whatever it returns, typically 0.
                    if (index >= streams.Count)
                    {
                        break;
                    }

                    currentStream = streams[index++];
                }
            }

            return totalRead;
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            throw new NotSupportedException("Stream is not writable");
        }

        /// <summary>
        /// Components are disposed even if they were never read.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);

            foreach (Stream stream in streams)
            {
                stream.Dispose();
            }
        }

        public override bool CanRead
        {
            get
            {
                return true;
            }
        }

        public override bool CanSeek
        {
            get
            {
                return false;
            }
        }

        public override bool CanWrite
        {
            get
            {
                return false;
            }
        }

        public override long Length
        {
            get
            {
                // Every component must support Length. The sum is fixed at first call, so later
                // growth of the last stream is not reflected.
                if (length < 0)
                {
                    length = 0;

                    foreach (Stream stream in streams)
                    {
                        length += stream.Length;
                    }
                }

                return length;
            }
        }

        public override long Position
        {
            get
            {
                // Counts only bytes returned by Read since construction.
                return position;
            }

            set
            {
                throw new NotSupportedException("Stream position cannot be set");
            }
        }
    }
}
