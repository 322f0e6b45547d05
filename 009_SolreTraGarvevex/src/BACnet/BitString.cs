using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SolreTra.Garvevex.BACnet
{
	/// <summary>
	/// Bits are stored most significant bit first within each byte; index 0 is bit 0x80 of the
	/// first byte.
	/// </summary>
	public class BitString
	{
        public static readonly BitString Empty = new BitString(new byte[0], 0);

		//Bit masks for accessing individual bits
		static readonly byte[] BitMasks = new byte[] { 0x80, 0x40, 0x20, 0x10, 0x08, 0x04, 0x02, 0x01 };

		readonly byte[] value;

		/// <summary>
		/// A number of 0 to 7, inclusive.  This indicates the number of bits not used 
		/// in the final octet.  Zero indicates that all bits of the final octet are in
		/// use. {BACnet 107/20} 20.2.10
		/// </summary>
		readonly byte unusedBits;

		#region constructors
        public BitString(params bool[] bools)
            : this(new BitArray(bools))
        { }

        public BitString(BitArray bits)
        {
            //Determine the size in bytes
            int bytes = (bits.Length + 7) / 8;

            byte[] temp = new byte[bytes];

            //Set the bits
            for (int i = 0; i < bits.Length; i++)
            {
                byte bitPos = (byte)(7 - (i % 8));
                int bytepos = i / 8;
                byte bit = (byte)(bits[i] == true ? 1 : 0);
                byte mask = (byte)(bit << bitPos);
                temp[bytepos] += mask; //add the bit into the buffer.
            }

            this.value = temp;
			// The unused count is the padding in the last byte, e.g. 10 bits take 2 bytes and
			// leave 6 unused.
			this.unusedBits = (byte) (bytes*8 - bits.Length);
        }

        public BitString(byte[] bytes, byte unusedBits)
        {
            if (bytes == null) 
                throw new ArgumentNullException();

            if (unusedBits > 7)
                throw new ArgumentOutOfRangeException("unusedBits", "Value must be less than 8");

            // The array is copied, so later changes by the caller do not affect this instance.
            this.value = (byte[])bytes.Clone();

			//according to the requirements, the number of unused bits must
			//be zero if the bit string does not contain any bits.
			this.unusedBits = bytes.Length == 0 ? (byte)0 : unusedBits;
        }

		public BitString(byte flags)
			: this(new byte[] { flags }, 0)
		{
		}
		#endregion

		public bool this[int index]
		{
			get
			{
				// A negative index gets past this check and fails on the array access instead.
				if (index < this.Length)
				{
					int byteno = index / 8;
					int bitno = index % 8;
					return IsBitSet(value[byteno], bitno);
				}

				throw new IndexOutOfRangeException();
			}
		}

		/// <summary>
		/// The number of bits in the bit string
		/// </summary>
		public int Length
		{
			get
			{
				return (this.value.Length * 8) - this.unusedBits;
			}
		}

		private static bool IsBitSet(byte theByte, int index)
		{
			byte bitMask = BitMasks[index];
			return ((theByte & bitMask) != 0);
		}

		#region Support for equality

		public override bool Equals(object obj)
		{
            if (obj == null) 
                return false;

            if (obj.GetType() != this.GetType()) 
                return false;

            BitString bs = (BitString)obj;

            // Equality needs both the same unused count and the same bytes, so padding bits that
            // differ make two otherwise equal strings unequal.
            return this.unusedBits == bs.unusedBits && EnumerableHelper.Equals(this.value, bs.value);
		}

		public override int GetHashCode()
		{
			// The hash ignores unusedBits, which stays consistent with Equals because it only
			// allows extra collisions.
			return EnumerableHelper.GetHashCode(value);
		}

		public static bool operator ==(BitString lhs, BitString rhs)
		{
            if (lhs is null && rhs is null)
            {
                return true;
            }

            if (lhs is null || rhs is null)
            {
                return false;
            }

            return lhs.Equals(rhs);
		}

		public static bool operator !=(BitString lhs, BitString rhs)
		{
			return !(lhs == rhs);
		}

		#endregion
        
        /// <summary>
		/// The number of bits not used in the last byte
		/// </summary>
		public byte UnusedBits 
		{
			get
			{
				return this.unusedBits;
			}
		}

		public byte[] GetBytes()
		{
			// Returns a copy, so callers cannot change the internal buffer.
			return (byte[])this.value.Clone();
		}

		public override string ToString()
		{
		    var sb = new StringBuilder(16);
		    for (var i = 0; i < Length; ++i)
		        sb.Append(this[i] ? 1 : 0);

		    return sb.ToString();
		}

        public static BitString Parse(string value)
        {
            if (value == null)
                throw new ArgumentNullException("value");

            BitString result;

            if (!TryParse(value, out result))
                throw new FormatException();

            return result;
        }

	    public static bool TryParse(string value, out BitString result)
	    {
	        result = BitString.Empty;

	        if (value == null)
	            return false;

	        // An empty string parses successfully to Empty, whereas null fails.
	        if (value == string.Empty)
	            return true;

	        var list = new List<bool>(value.Length);

	        foreach (var c in value)
	        {
	            // Only the characters '0' and '1' are accepted; whitespace or any other character
	            // makes the parse fail.
	            if (c == '0')
	                list.Add(false);
	            else if (c == '1')
	                list.Add(true);
	            else
	                return false;
	        }

	        result = new BitString(list.ToArray());
	        return true;
	    }

    }
}
