using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// An array of bytes.
    /// </summary>
    public struct HexBinary : IEnumerable<byte>
    {
        /// <summary>
        /// Null in default(HexBinary). Every member treats that as zero bytes.
        /// </summary>
        private List<byte> Data { get; }

        /// <summary>
        /// Creates a hex binary from a hex string.
        /// </summary>
        /// <param name="hexstring">A hex string (without the leading x, e.g. hexstring = "ff00").</param>
        public HexBinary(string hexstring)
        {
            // Each pair of characters from an even offset becomes one byte, so "ff00" gives {255,
            // 0}, and upper and lower case both parse. An odd length throws
            // ArgumentOutOfRangeException on the last pair, a non-hex character throws
            // FormatException, and an empty string gives no bytes.
            this.Data = Enumerable.Range(0, hexstring.Length).Where(bit => bit % 2 == 0).Select(bit => Convert.ToByte(hexstring.Substring(bit, 2), 16)).ToList();
        }

        /// <summary>
        /// Creates a hex binary from byte data.
        /// </summary>
        /// <param name="data">Byte data.</param>
        public HexBinary(IEnumerable<byte> data)
        {
            this.Data = new List<byte>(data);
        }

        /// <summary>
        /// A string representation of this array of bytes.
        /// </summary>
        /// <returns>A string representation of this array of bytes.</returns>
        public override string ToString()
        {
            if (Data is null)
                return "";

            StringBuilder result = new StringBuilder();
            // Two lowercase digits per byte, so {255, 0} prints "ff00", which the string
            // constructor reads back.
            Data.ForEach(b => result.Append(b.ToString("x2")));
            return result.ToString();
        }

        /// <summary>
        /// Determines if an object is a hex binary value equal to this hex binary value.
        /// </summary>
        /// <param name="obj">An object.</param>
        /// <returns>True, if the object is a hex binary value equal to this one.  False, if otherwise.</returns>
        public override bool Equals(object obj)
        {
            if (obj is null) return false;
            if (!(obj is HexBinary)) return false;

            var test = (HexBinary)obj;
            // Null and empty data compare equal, both counting as zero bytes.
            if (this.Data is null && test.Data is null) return true;

            var data = this.Data ?? new List<byte>(0);
            var testData = test.Data ?? new List<byte>(0);

            if (data.Count != testData.Count) return false;

            return data.SequenceEqual(testData);
        }

        /// <summary>
        /// Gets the hashcode for this array of bytes.
        /// </summary>
        /// <returns>The hashcode for this array of bytes.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                var value = 13;
                if (Data is null) return value;
                // {255, 0}: 13 + 403 + 255 = 671, then 671 × 32 = 21472. Null and empty both give
                // 13, matching equality.
                Data.ForEach(b => value += (value * 31) + b);
                return value;
            }
        }

        /// <summary>
        /// Gets an enumerator for the bytes contained in this array of bytes.
        /// </summary>
        /// <returns>An enumerator for the bytes contained in this array of bytes.</returns>
        public IEnumerator<byte> GetEnumerator()
        {
            // default(HexBinary) enumerates as empty instead of throwing.
            if (Data is null) return Enumerable.Empty<byte>().GetEnumerator();
            return Data.GetEnumerator();
        }

        /// <summary>
        /// Gets an enumerator for the bytes contained in this array of bytes.
        /// </summary>
        /// <returns>An enumerator for the bytes contained in this array of bytes.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            if (Data is null) return Enumerable.Empty<byte>().GetEnumerator();
            return Data.GetEnumerator();
        }

        /// <summary>
        /// Determines if two arrays of bytes are equal.
        /// </summary>
        /// <param name="a">An array of bytes.</param>
        /// <param name="b">Another array of bytes.</param>
        /// <returns>True, if the arrays are equal.  False, if otherwise.</returns>
        public static bool operator ==(HexBinary a, HexBinary b)
        {
            // Same rules as Equals: null and empty are equal. Otherwise the same bytes must appear
            // in the same order.
            if (a.Data is null && b.Data is null) return true;

            var aData = a.Data ?? new List<byte>(0);
            var bData = b.Data ?? new List<byte>(0);

            if (aData.Count != bData.Count) return false;

            return aData.SequenceEqual(bData);
        }

        /// <summary>
        /// Determines if two arrays of bytes are different.
        /// </summary>
        /// <param name="a">An array of bytes.</param>
        /// <param name="b">Another array of bytes.</param>
        /// <returns>True, if the arrays are different.  False, if otherwise.</returns>
        public static bool operator !=(HexBinary a, HexBinary b)
        {
            return !(a == b);
        }
    }
}
