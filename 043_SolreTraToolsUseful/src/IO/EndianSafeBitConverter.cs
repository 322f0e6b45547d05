/*
 * Converts numbers to and from byte arrays in a chosen byte order. Each ToBytes overload takes the
 * machine-order bytes from BitConverter and passes them through Order. Each reader copies a slice
 * with Take, puts it in machine order, then decodes it with BitConverter. The same call therefore
 * gives the same bytes on any machine.
 */
namespace SolreTra.Tools.Useful.IO
{
    using System;

    /// <summary>
    /// Converts numbers to and from bytes of a given byte order, whatever the byte order of the machine.
    /// </summary>
    public static class EndianSafeBitConverter
    {
        private static byte[] Order(byte[] bytes, Endianness endianness)
        {
            // This is true only when the machine order and the requested order differ. For
            // example, on a little-endian machine asking for big-endian, ushort 1 goes from 01 00
            // to 00 01.
            if (BitConverter.IsLittleEndian != (endianness == Endianness.LittleEndian))
            {
                // The reversal is in place, so Order is only given fresh arrays from GetBytes or
                // Take, never a caller's buffer.
                Array.Reverse(bytes);
            }

            return bytes;
        }

        private static byte[] Take(byte[] bytes, int index, int count, Endianness endianness)
        {
            // Copying first leaves the caller's array untouched. Array.Copy throws if index +
            // count runs past its end.
            var part = new byte[count];
            Array.Copy(bytes, index, part, 0, count);
            return Order(part, endianness);
        }

        public static byte[] ToBytes(this ushort value, Endianness endianness) => Order(BitConverter.GetBytes(value), endianness);

        public static byte[] ToBytes(this short value, Endianness endianness) => Order(BitConverter.GetBytes(value), endianness);

        public static byte[] ToBytes(this uint value, Endianness endianness) => Order(BitConverter.GetBytes(value), endianness);

        public static byte[] ToBytes(this int value, Endianness endianness) => Order(BitConverter.GetBytes(value), endianness);

        public static byte[] ToBytes(this ulong value, Endianness endianness) => Order(BitConverter.GetBytes(value), endianness);

        public static byte[] ToBytes(this long value, Endianness endianness) => Order(BitConverter.GetBytes(value), endianness);

        public static byte[] ToBytes(this float value, Endianness endianness) => Order(BitConverter.GetBytes(value), endianness);

        public static byte[] ToBytes(this double value, Endianness endianness) => Order(BitConverter.GetBytes(value), endianness);

        /// <summary>
        /// The four 32-bit parts of <see cref="decimal.GetBits(decimal)"/>, each in the given byte order.
        /// </summary>
        public static byte[] ToBytes(this decimal value, Endianness endianness)
        {
            // GetBits gives four ints, so the result is always 16 bytes. Each int is ordered on
            // its own and lands at offset i * 4, so the order of the four parts never changes.
            var bytes = new byte[16];
            var parts = decimal.GetBits(value);
            for (var i = 0; i < parts.Length; i++)
            {
                parts[i].ToBytes(endianness).CopyTo(bytes, i * 4);
            }

            return bytes;
        }

        /// <summary>
        /// Each reader takes a fixed width starting at index: 2, 4 or 8 bytes, depending on the
        /// type.
        /// </summary>
        public static float ToFloat(byte[] bytes, int index, Endianness endianness) => BitConverter.ToSingle(Take(bytes, index, 4, endianness), 0);

        public static double ToDouble(byte[] bytes, int index, Endianness endianness) => BitConverter.ToDouble(Take(bytes, index, 8, endianness), 0);

        public static ushort ToUInt16(byte[] bytes, int index, Endianness endianness) => BitConverter.ToUInt16(Take(bytes, index, 2, endianness), 0);

        public static short ToInt16(byte[] bytes, int index, Endianness endianness) => BitConverter.ToInt16(Take(bytes, index, 2, endianness), 0);

        public static uint ToUInt32(byte[] bytes, int index, Endianness endianness) => BitConverter.ToUInt32(Take(bytes, index, 4, endianness), 0);

        public static int ToInt32(byte[] bytes, int index, Endianness endianness) => BitConverter.ToInt32(Take(bytes, index, 4, endianness), 0);

        public static ulong ToUInt64(byte[] bytes, int index, Endianness endianness) => BitConverter.ToUInt64(Take(bytes, index, 8, endianness), 0);

        public static long ToInt64(byte[] bytes, int index, Endianness endianness) => BitConverter.ToInt64(Take(bytes, index, 8, endianness), 0);
    }
}
