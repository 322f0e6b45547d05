/*
 * Immutable byte sequence: the constructor and GetBytes each clone the array, and the indexer only
 * reads. Equality is byte by byte and requires the exact same runtime type. ToString writes two
 * uppercase hexadecimal digits per byte, and Parse and TryParse read hexadecimal back in either
 * letter case.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace SolreTra.Garvevex.BACnet
{
    public class OctetString
    {
        private readonly byte[] value;

        public OctetString(byte[] bytes)
        {
            if (bytes == null)
            {
                throw new ArgumentNullException();
            }
            // The clone means later changes to the caller's array don't change this value.
            value = (byte[])bytes.Clone();
        }

        public byte this[int index]
        {
            get
            {
                // A negative index is left to the array access, which throws
                // IndexOutOfRangeException as well.
                if (index >= value.Length) throw new IndexOutOfRangeException();
                return value[index];
            }
        }

        public int Length => value.Length;

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            // Compares exact runtime types, so an instance of a derived class never equals a base
            // instance with the same bytes.
            if (obj.GetType() != GetType())
            {
                return false;
            }
            var rhs = (OctetString)obj;

            if (value.Length != rhs.value.Length)
            {
                return false;
            }
            for (var i = 0; i < value.Length; i++)
            {
                if (value[i] != rhs.value[i])
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Both sides are cast to object so the null checks don't call this operator again; two
        /// nulls are equal, one null is not.
        /// </summary>
        public static bool operator ==(OctetString lhs, OctetString rhs)
        {
            if (((object)lhs == null) && ((object)rhs == null))
            {
                return true;
            }
            if (((object)lhs == null) || ((object)rhs == null))
            {
                return false;
            }
            return lhs.Equals(rhs);
        }

        public static bool operator !=(OctetString lhs, OctetString rhs)
        {
            return !(lhs == rhs);
        }

        public byte[] GetBytes()
        {
            // Returns a copy, so the caller can change it without changing this value.
            return (byte[])value.Clone();
        }

        /// <summary>
        /// For example, bytes {0x0A, 0xFF} give "0AFF"; a zero-length value gives the empty string.
        /// </summary>
        public override string ToString()
        {
            if (value.Length == 0)
            {
                return string.Empty;
            }
            var sb = new StringBuilder(value.Length * 2);
            foreach (var b in value)
            {
                sb.Append(b.ToString("X2"));
            }
            return sb.ToString();
        }

        public override int GetHashCode()
        {
            return EnumerableHelper.GetHashCode<byte>(value);
        }

        /// <summary>
        /// Shared zero-length instance; TryParse hands it out as the result whenever it returns
        /// false.
        /// </summary>
        public static readonly OctetString Empty = new OctetString(new byte[0]);

        public static OctetString Parse(string value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            OctetString result;
            if (!TryParse(value, out result))
            {
                throw new FormatException();
            }

            return result;
        }

        /// <summary>
        /// On any failure the result is Empty. Odd-length input fails at once. The empty string
        /// succeeds with a new zero-length value. For example, "1f" gives one byte: 1 shifted left
        /// 4 is 16, plus 15 is 31 (0x1F).
        /// </summary>
        public static bool TryParse(string value, out OctetString result)
        {
            result = Empty;
            if (value == null)
            {
                return false;
            }
            if (value.Length % 2 != 0)
            {
                return false;
            }
            var bytes = new List<byte>((value.Length / 2));
            for (var i = 0; i < value.Length; i += 2)
            {
                int firstDigit;
                if (!TryGetDigit(value[i], out firstDigit))
                {
                    return false;
                }
                int secondDigit;
                if (!TryGetDigit(value[i + 1], out secondDigit))
                {
                    return false;
                }
                bytes.Add((byte)((firstDigit << 4) + secondDigit));
            }
            result = new OctetString(bytes.ToArray());
            return true;
        }

        /// <summary>
        /// Accepts only 0-9, a-f and A-F, so whitespace, separators or a "0x" prefix make parsing
        /// fail.
        /// </summary>
        private static bool TryGetDigit(char value, out int result)
        {
            if ((value >= '0') && (value <= '9'))
            {
                result = value - '0';
                return true;
            }
            if ((value >= 'a') && (value <= 'f'))
            {
                result = value - 'a' + 10;
                return true;
            }
            if ((value >= 'A') && (value <= 'F'))
            {
                result = value - 'A' + 10;
                return true;
            }
            result = 0;
            return false;
        }

        /// <summary>
        /// A null array converts to null instead of throwing as the constructor does; a non-null
        /// array is cloned.
        /// </summary>
        public static implicit operator OctetString(byte[] value)
        {
            return value == null ? null : new OctetString(value);
        }
    }
}
