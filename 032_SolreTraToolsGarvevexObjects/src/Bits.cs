using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SolreTra.Tools.Garvevex.Useful;
using SolreTra.Tools.Useful.Exceptions;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// An array of bits.
    /// </summary>
    public struct Bits : IEnumerable<bool>
    {
        /// <summary>
        /// Null in default(Bits). Count, ToString, the enumerator and equality treat that as zero
        /// bits, but the indexer throws instead.
        /// </summary>
        private List<bool> bits;

        /// <summary>
        /// Create a new array of bits.
        /// </summary>
        /// <param name="bits">The bits.</param>
        public Bits(params bool[] bits)
        {
            // The bits are copied, so later changes to the caller's array don't show through.
            this.bits = new List<bool>(bits);
        }

        /// <summary>
        /// Create a new array of bits.
        /// </summary>
        /// <param name="bits">The bits.</param>
        public Bits(IEnumerable<bool> bits)
        {
            this.bits = new List<bool>(bits);
        }

        /// <summary>
        /// The number of bits in this array.
        /// </summary>
        public int Count => this.bits?.Count ?? 0;

        /// <summary>
        /// Gets a bit.
        /// </summary>
        /// <param name="bit">The index of the bit.</param>
        /// <returns>The requested bit.</returns>
        public bool this[int bit]
        {
            get
            {
                if (bits is null)
                    throw new System.InvalidOperationException("The bit array is empty.");

                Ensure.IndexInCollection(nameof(bit), bit, bits.Count, false);
                return bits[bit];
            }
        }

        /// <summary>
        /// Gets the string representation of a Bits.
        /// </summary>
        /// <returns>The string representation of a Bits</returns>
        public override string ToString()
        {
            if (bits is null)
                return "";

            StringBuilder builder = new StringBuilder();
            foreach (var b in bits)
            {
                // Bit 0 is written first, so {true, false, true} gives "101". Parse reads the same
                // order.
                builder.Append(b ? "1" : "0");
            }

            return builder.ToString();
        }

        /// <summary>
        /// Sets a bit to true.
        /// </summary>
        /// <param name="index">The index of the bit to set.</param>
        /// <returns>The new bit array.</returns>
        public Bits Set(int index)
        {
            Ensure.IndexInCollection(nameof(index), index, this.bits?.Count ?? 0, false);
            // Set and Clear return a changed copy and leave this value untouched. On a value with
            // no bits every index fails the check.
            return new Bits(new List<bool>(this.bits ?? Enumerable.Empty<bool>()) { [index] = true });
        }

        /// <summary>
        /// Sets a bit to false.
        /// </summary>
        /// <param name="index">The index of the bit to clear.</param>
        /// <returns>The new bit array.</returns>
        public Bits Clear(int index)
        {
            Ensure.IndexInCollection(nameof(index), index, this.bits?.Count ?? 0, false);
            return new Bits(new List<bool>(this.bits ?? Enumerable.Empty<bool>()) { [index] = false });
        }

        /// <summary>
        /// Parses a string of '0's and '1's into an array of bits.
        /// </summary>
        /// <param name="bitString">The bit string.</param>
        /// <returns>The array of bits.</returns>
        public static Bits Parse(string bitString)
        {
            var bitletters = new bool[bitString.Length];
            for (int i = 0; i < bitString.Length; ++i)
            {
                // Only '0' and '1' are allowed, so spaces or any other character throw. An empty
                // string gives zero bits, which compares equal to default(Bits).
                if (bitString[i] == '0' || bitString[i] == '1') bitletters[i] = bitString[i] == '1';
                else throw new ArgumentValueException<string>(nameof(bitString), bitString, $"Bit strings may only contain '0' and '1', found '{bitString[i]}'.");
            }

            return new Bits(bitletters);
        }

        /// <summary>
        /// Gets an enumerator for the bits.
        /// </summary>
        /// <returns>An enumerator for the bits.</returns>
        public IEnumerator<bool> GetEnumerator()
        {
            return (this.bits ?? Enumerable.Empty<bool>()).GetEnumerator();
        }

        /// <summary>
        /// Gets an enumerator for the bits.
        /// </summary>
        /// <returns>An enumerator for the bits.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        /// <summary>
        /// Determines if two arrays of bits are equal.
        /// </summary>
        /// <param name="a">An array of bits.</param>
        /// <param name="b">Another array of bits.</param>
        /// <returns>True, if the arrays of bits are equal.  False, if otherwise.</returns>
        public static bool operator ==(Bits a, Bits b)
        {
            // Equal means the same length and the same bit at every position. Null and empty lists
            // both count as length zero.
            if (a.Count != b.Count) return false;

            for (int i = 0; i < a.Count; i++)
            {
                if (a[i] != b[i])
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Determines if two arrays aren't equal.
        /// </summary>
        /// <param name="a">An array of bits.</param>
        /// <param name="b">Another array of bits.</param>
        /// <returns>True, if the arrays of bits are different.  False, if otherwise.</returns>
        public static bool operator !=(Bits a, Bits b)
        {
            return !(a == b);
        }

        /// <summary>
        /// Determines if an object is an array of bits equal to this array of bits.
        /// </summary>
        /// <param name="obj">An object.</param>
        /// <returns>True, if the object is an equal list of bits.  False, if otherwise.</returns>
        public override bool Equals(object obj)
        {
            if (obj is Bits)
            {
                var test = (Bits)obj;
                if (this.Count != test.Count) return false;

                var result = true;
                var index = 0;
                foreach (var b in this)
                {
                    // All bits are visited even after a mismatch. The result still matches ==.
                    result = result && (b == test[index++]);
                }
                return result;
            }
            else
                return false;
        }

        /// <summary>
        /// Gets the hashcode for this array of bits.
        /// </summary>
        /// <returns>The hashcode.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                var h = 13;
                foreach (var b in this)
                {
                    // A bool hashes as 1 for true and 0 for false, so "10" gives 13 + 403 + 1 =
                    // 417, then 417 × 32 = 13344. Empty and default both give 13, matching
                    // equality.
                    h += (h * 31) + b.GetHashCode();
                }
                return h;
            }
        }
    }
}
