using System;
using System.IO;
using System.Text;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.IO;

namespace SolreTra.Tools.Useful.Extensions
{
    /// <summary>
    /// Extensions for <see cref="System.IO.Stream"/> to help with reading and writing encoded numerics and binary data for the like.
    /// </summary>
    public static class StreamExtensions
    {
        /// <summary>
        /// Returns a <see cref="System.IO.Stream"/> which wraps <paramref name="stream"/>, but ignores calls to <see cref="System.IO.Stream.Dispose()"/> on itself.
        /// </summary>
        /// <param name="stream">The stream to wrap.</param>
        /// <returns>A stream wrapping <paramref name="stream"/> that ignores calls to <see cref="System.IO.Stream.Dispose()"/>.</returns>
        public static Stream LeaveOpen(this Stream stream)
        {
            // The wrapper is what later receives Dispose calls, so disposing the returned stream
            // leaves the stream passed in open for further use.
            return new IO.LeaveOpenStream(stream);
        }

        /// <summary>
        /// Attempts to read the specified number of bytes from the stream, up to the given <paramref name="count"/>.
        /// </summary>
        /// <param name="stream">The <see cref="System.IO.Stream"/> to read data from.</param>
        /// <param name="count">The number of bytes to read from the <paramref name="stream"/>.  Must be non-negative.</param>
        /// <returns>A tuple containing the byte array of data read from the stream and the number of bytes that were read from the stream.  Note that Item2 (the number of bytes read) may be less than count.</returns>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when the specified <paramref name="count"/> is negative.</exception>
        public static (byte[] data, int numberOfBytesRead) Read(this Stream stream, int count)
        {
            // Checked before allocation because a negative count would otherwise fail inside the
            // array constructor with a less specific exception.
            if (count < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(count), "count must be non-negative");
            }

            var buffer = new byte[count];
            var offset = 0;
            int n;
            // Stream.Read may return fewer bytes than asked for without being at the end, so the
            // loop keeps reading until count is reached or a read returns 0, which marks the end
            // of the stream.
            while (offset < count && (n = stream.Read(buffer, offset, count - offset)) != 0)
            {
                offset += n;
            }

            // The buffer is always count bytes long; only the first offset bytes hold data, and
            // the rest stay zero when the stream ends early.
            return (buffer, offset);
        }

        #region Write[Type]

        /// <summary>
        /// Writes an <see cref="ushort"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteUInt16(this Stream stream, ushort value, Endianness endianness)
        {
            // The byte order is applied by ToBytes, so the write below copies the bytes unchanged;
            // each Write method emits exactly the width of its type, for example 4 bytes for an
            // int.
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes an <see cref="short"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteInt16(this Stream stream, short value, Endianness endianness)
        {
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes an <see cref="uint"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteUInt32(this Stream stream, uint value, Endianness endianness)
        {
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes an <see cref="int"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteInt32(this Stream stream, int value, Endianness endianness)
        {
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes an <see cref="ulong"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteUInt64(this Stream stream, ulong value, Endianness endianness)
        {
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes an <see cref="long"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteInt64(this Stream stream, long value, Endianness endianness)
        {
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes an <see cref="float"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteFloat(this Stream stream, float value, Endianness endianness)
        {
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes an <see cref="decimal"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteDecimal(this Stream stream, decimal value, Endianness endianness)
        {
            // The decimal writer goes through the same ToBytes path, but there is no matching
            // ReadDecimal here, so a reader must decode those bytes itself.
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes an <see cref="double"/> value of given endianness to the stream.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The value to write.</param>
        /// <param name="endianness">The endianness of the stream.</param>
        public static void WriteDouble(this Stream stream, double value, Endianness endianness)
        {
            var bytes = value.ToBytes(endianness);

            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// Writes a length-encoded utf-8 string to a stream.  Null strings are safe to write as well.  Note that the encoding of the length will be specified by the endianness.
        /// </summary>
        /// <param name="stream">The stream to write to.</param>
        /// <param name="value">The string to write</param>
        /// <param name="endianness">The endianness of the stream</param>
        public static void WriteLengthEncodedUtf8String(this Stream stream, string value, Endianness endianness)
        {
            // A null string is written as the length -1 with no payload, which keeps it distinct
            // from an empty string, written as length 0.
            if (value == null)
            {
                stream.WriteInt32(-1, endianness);
                return;
            }

            // The prefix counts UTF-8 bytes, not characters: "é" is one character but writes a
            // length of 2 followed by 2 bytes.
            var utf8EncodedBytes = Encoding.UTF8.GetBytes(value);
            // The length goes first so the reader knows how many bytes to pull before decoding.
            stream.WriteInt32(utf8EncodedBytes.Length, endianness);
            stream.Write(utf8EncodedBytes, 0, utf8EncodedBytes.Length);
        }

        #endregion // Write[Type]

        #region Read[Primitive]

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a <see cref="float"/> from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The next four bytes of the stream converted to a <see cref="float"/>.</returns>
        public static float ReadFloat(this Stream stream, Endianness endianness)
            => EndianSafeBitConverter.ToFloat(stream.ReadBytesOrFail(4), 0, endianness);

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a <see cref="double"/> from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The next eight bytes of the stream converted to a <see cref="double"/>.</returns>
        public static double ReadDouble(this Stream stream, Endianness endianness)
            => EndianSafeBitConverter.ToDouble(stream.ReadBytesOrFail(8), 0, endianness);

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a <see cref="ushort"/> from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The next two bytes of the stream converted to a <see cref="ushort"/>.</returns>
        public static ushort ReadUInt16(this Stream stream, Endianness endianness)
            => EndianSafeBitConverter.ToUInt16(stream.ReadBytesOrFail(2), 0, endianness);

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a <see cref="short"/> from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The next two bytes of the stream converted to a <see cref="short"/>.</returns>
        public static short ReadInt16(this Stream stream, Endianness endianness)
            => EndianSafeBitConverter.ToInt16(stream.ReadBytesOrFail(2), 0, endianness);

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a <see cref="uint"/> from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The next four bytes of the stream converted to a <see cref="uint"/>.</returns>
        public static uint ReadUInt32(this Stream stream, Endianness endianness)
            => EndianSafeBitConverter.ToUInt32(stream.ReadBytesOrFail(4), 0, endianness);

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a <see cref="int"/> from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The next four bytes of the stream converted to a <see cref="int"/>.</returns>
        public static int ReadInt32(this Stream stream, Endianness endianness)
            => EndianSafeBitConverter.ToInt32(stream.ReadBytesOrFail(4), 0, endianness);

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a <see cref="ulong"/> from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The next eight bytes of the stream converted to a <see cref="ulong"/>.</returns>
        public static ulong ReadUInt64(this Stream stream, Endianness endianness)
            => EndianSafeBitConverter.ToUInt64(stream.ReadBytesOrFail(8), 0, endianness);

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a <see cref="long"/> from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The next eight bytes of the stream converted to a <see cref="long"/>.</returns>
        public static long ReadInt64(this Stream stream, Endianness endianness)
            => EndianSafeBitConverter.ToInt64(stream.ReadBytesOrFail(8), 0, endianness);

        /// <summary>
        /// Reads (in the given stream of <paramref name="endianness"/>) a length-encoded utf-8 string from the given <see cref="Stream"/> in the given endianness while advancing the stream's position.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="endianness">The endianness of the bytes in the <paramref name="stream"/>.</param>
        /// <returns>The utf-8 encoded string in the <paramref name="stream"/> with a length given by the data in the stream.</returns>
        /// <exception cref="IOException">Thrown when the read length is not valid (not -1 and is negative).</exception>
        public static string ReadLengthEncodedUtf8String(this Stream stream, Endianness endianness)
        {
            // The prefix is read with the same endianness the writer used; a mismatch turns a
            // length such as 5 into a very large number.
            var length = stream.ReadInt32(endianness);
            // -1 is the value reserved by WriteLengthEncodedUtf8String for a null string.
            if (length == -1)
            {
                return null;
            }
            else if (length < 0)
            {
                // Any other negative length cannot come from the writer, so the data is treated as
                // corrupt.
                throw new IOException("Invalid length detected when reading a length-encoded UTF8 string from a stream.");
            }

            var data = new byte[length];
            // Fill stops at the end of the stream, so a short count means the payload was
            // truncated after its length prefix.
            if (stream.Fill(data) != length)
            {
                throw new IOException("Unexpectedly reached the end of the stream when reading a length-encoded UTF8 string.");
            }

            return Encoding.UTF8.GetString(data);
        }

        #endregion // Read[Primitive]

        #region ReadBytesOrFail...

        /// <summary>
        /// Attempts to read, from the current <see cref="Stream"/> position, the number of bytes specified by <paramref name="count"/> while advancing the position of the stream.<para/>
        /// An <see cref="EndOfStreamException"/> will be thrown should the given <paramref name="stream"/> not contain enough data to satisfy the request (the end of the stream would need to be reached).
        /// If such an exception is thrown, the <paramref name="stream"/>'s position will no longer be advanced (it will cease reading and this function will return before reading is able to complete.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="count">The number of bytes to read from the <paramref name="stream"/>.</param>
        /// <returns>The requested number of bytes from the stream.</returns>
        /// <exception cref="EndOfStreamException">Thrown should <paramref name="stream"/> be unable to satisfy the request.</exception>
        /// <remarks>Note that this function can be called with <paramref name="count"/> of 0, which will return an empty byte array instantly (with no stream interaction).</remarks>
        public static byte[] ReadBytesOrFail(this Stream stream, int count)
        {
            // Read already loops over partial reads, so a shortfall here can only mean the stream
            // ended; negative counts are rejected inside Read.
            var (data, n) = stream.Read(count);
            // Bytes consumed before the failure are not pushed back, so the stream position has
            // still moved past them.
            if (n != count)
            {
                throw new EndOfStreamException();
            }

            return data;
        }

        /// <summary>
        /// Attempts to read, from the current <see cref="Stream"/> position, the specified <paramref name="count"/> of bytes from <paramref name="stream"/> while advancing the position of the stream.<para/>
        /// An <see cref="EndOfStreamException"/> will be thrown should the given <paramref name="stream"/> not contain enough data to satisfy the request (the end of the stream would need to be reached).
        /// If such an exception is thrown, the <paramref name="stream"/>'s position will no longer be advanced (it will cease reading and this function will return before reading is able to complete.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="buffer">The array to read the data into.  Bytes beyond <paramref name="count"/> are left unchanged.</param>
        /// <param name="count">The number of bytes to read from the <paramref name="stream"/>.  Cannot be greater than the length of <paramref name="buffer"/>.</param>
        /// <exception cref="EndOfStreamException">Thrown should <paramref name="stream"/> be unable to satisfy the request.</exception>
        public static void ReadBytesOrFail(this Stream stream, byte[] buffer, int count)
        {
            // Both checks run before any read, so bad arguments leave the stream untouched.
            if (count < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(count), "Parameter count must be non-negative.");
            }
            // Bytes past count in buffer are never written, so buffer may be longer than count.
            if (buffer.Length < count)
            {
                throw new ArgumentException("The given buffer is not large enough to contain the amount of data requested to be read.", nameof(buffer));
            }

            var items = 0;
            int n;
            // Reads go straight into the caller's buffer, so on failure its first items bytes
            // already hold partial data.
            while (items < count && (n = stream.Read(buffer, items, count - items)) != 0)
            {
                items += n;
            }

            if (items != count)
            {
                throw new EndOfStreamException();
            }
        }

        #endregion // ReadBytesOrFail...

        #region ReadWhile/ReadUntil

        /// <summary>
        /// Reads from the given <paramref name="stream"/> while the byte read is still satisfying the <paramref name="test"/> given.<para/>
        /// Note that the read may end in the middle of a multi-byte character, resulting in an incomplete byte sequence being read.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="test">The delegate to test the read byte against.</param>
        public static void ReadWhile(this Stream stream, Func<byte, bool> test)
        {
            // The byte that fails the test is also consumed, so the stream ends up one byte past
            // the last matching byte, or at the end of the stream.
            int val;
            do
            {
                val = stream.ReadByte();
            }
            while (val >= 0 && test((byte)val));
        }

        /// <summary>
        /// Reads from the given <paramref name="stream"/> until such time as the byte returned would fail the <paramref name="test"/> given.<para/>
        /// Note that the read may end in the middle of a multi-byte character, resulting in an incomplete byte sequence being read.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="test">The delegate to test the read byte against.</param>
        public static void ReadUntil(this Stream stream, Func<byte, bool> test)
            => stream.ReadWhile((byte b) => !test(b));

        #endregion // ReadWhile/ReadUntil

        /// <summary>
        /// Attempts to fill <paramref name="buffer"/> completely with the next <paramref name="buffer"/>.Length bytes from <paramref name="stream"/>.
        /// </summary>
        /// <param name="stream">The stream to read from.</param>
        /// <param name="buffer">The array to fill with data.</param>
        /// <returns>The number of bytes read from the stream.</returns>
        /// <remarks>If the length of the stream is less than the size of the buffer, then it will fill as much of the buffer as possible and return this number.</remarks>
        public static int Fill(this Stream stream, byte[] buffer)
        {
            // Unlike ReadBytesOrFail, a short stream is not an error here; the caller compares the
            // returned count with buffer.Length.
            var index = 0;
            int n;

            while (index < buffer.Length && (n = stream.Read(buffer, index, buffer.Length - index)) != 0)
            {
                index += n;
            }

            return index;
        }
    }
}
