using System;
using System.ComponentModel;

namespace SolreTra.Garvevex.CovServer
{
    /// <summary>
    /// Alias class for handling 8 byte aliases.
    /// </summary>
    [DefaultProperty("StringValue")]
    public sealed class Alias
    {
        private UInt64 val;

        /// <summary>
        /// Alias constructor
        /// </summary>
        /// <param name="value">8 byte alias</param>
        public Alias( UInt64 value )
        {
            val = value;
        }

        /// <summary>
        /// Alias constructor
        /// </summary>
        /// <param name="aliasLow">Upper 4 bytes of the alias</param>
        /// <param name="aliasHigh">Lower 4 bytes of the alias</param>
        public Alias( UInt32 aliasLow, UInt32 aliasHigh )
        {
            // aliasLow fills the most significant 32 bits and aliasHigh the least significant.
            // They cannot overlap, so the addition never carries. For example, (0x1, 0x2) gives
            // 0x0000000100000002.
            val = aliasHigh + (((UInt64)aliasLow) << 32);
        }

        /// <summary>
        /// Returns the alias as a UInt64 value
        /// </summary>
        /// <returns></returns>
        public UInt64 ToUInt64()
        {
            return val;
        }

        /// <summary>
        /// Least significant 4 bytes
        /// </summary>
        public UInt32 AliasHigh
        {
            get
            {
                // This returns the constructor's aliasHigh argument, i.e. the least significant 32
                // bits.
                return (UInt32)(val & 0xFFFFFFFF);
            }
        }

        /// <summary>
        /// Most significant 4 bytes
        /// </summary>
        public UInt32 AliasLow
        {
            get
            {
                // This returns the constructor's aliasLow argument, i.e. the most significant 32
                // bits.
                return (UInt32)((val & 0xFFFFFFFF00000000) >> 32);
            }
        }

        /// <summary>
        /// Cast from UInt64 conversion
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        public static implicit operator Alias( ulong val )
        {
            return new Alias( val );
        }

        /// <summary>
        /// Cast to UInt64 conversion
        /// </summary>
        /// <param name="alias"></param>
        /// <returns></returns>
        public static explicit operator ulong( Alias alias )
        {
            // A null Alias throws InvalidCastException here rather than NullReferenceException.
            if (alias == null)
            {
                throw new InvalidCastException( "Cannot cast null Alias to UInt64" );
            }
            return alias.val;
        }

        /// <summary>
        /// Equals override
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override Boolean Equals( Object obj )
        {
            if (obj == null)
            {
                return false;
            }
            if (!(obj is Alias))
            {
                return false;
            }

            Alias a = (Alias)obj;
            return this.val == a.val;

        }

        /// <summary>
        /// GetHashCode override
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Hashing the same 64-bit value that Equals compares keeps equal aliases in the same
            // hash bucket.
            return val.GetHashCode();
        }

        /// <summary>
        /// Alias equality operator override.
        /// </summary>
        /// <param name="lhs"></param>
        /// <param name="rhs"></param>
        /// <returns></returns>
        public static bool operator ==( Alias lhs, Alias rhs )
        {
            // ReferenceEquals is used so that these null checks do not recurse back into this
            // operator.
            if (ReferenceEquals( lhs, null ) && ReferenceEquals( rhs, null ))
            {
                return true;
            }
            if (ReferenceEquals( lhs, null ) || ReferenceEquals( rhs, null ))
            {
                return false;
            }

            // Both sides are non-null here, so Equals compares the stored 64-bit values.
            return lhs.Equals( rhs );
        }

        /// <summary>
        /// Alias inequality operator override.
        /// </summary>
        /// <param name="lhs"></param>
        /// <param name="rhs"></param>
        /// <returns></returns>
        public static bool operator !=( Alias lhs, Alias rhs )
        {
            return !(lhs == rhs);
        }

        /// <summary>
        /// Returns the alias as a hexadecimal string.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // The "X" format gives uppercase hex without leading zeros, so 0x0000000100000002
            // displays as "0x100000002".
            return "0x" + val.ToString( "X" );
        }

        /// <summary>
        /// String value used for DataBinding
        /// </summary>
        internal String StringValue
        {
            get
            {
                // This backs the DefaultProperty attribute on the class, so its name must stay
                // "StringValue".
                return this.ToString();
            }
        }
    }
}
