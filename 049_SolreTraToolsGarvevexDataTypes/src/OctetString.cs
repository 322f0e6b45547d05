using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DataTypes
{
	/// <summary>
	/// Represents an Octet String.
	/// </summary>
	public class OctetString
		: IEnumerable<byte>, IEquatableDataTypeValue<OctetString>
	{
		private static readonly string HexChars = "0123456789ABCDEF";
		private readonly byte[] bytes;

		/// <summary>
		/// The number of bytes in the octet string.
		/// </summary>
		public int Length { get { return this.bytes.Length; } }

		/// <summary>
		/// Says that this is an octet string.
		/// </summary>
		public DataType Type { get { return DataType.OctetString; } }

		/// <summary>
		/// Creates a new instance of the <see cref="OctetString"/> structure.
		/// </summary>
		/// <param name="value">
		/// An enumerable object containing the bytes the structure should be initialized
		/// with.
		/// </param>
		public
		OctetString( IEnumerable<byte> value )
		{
			// Copies the input, so later changes to the source leave this instance unchanged. A
			// null value throws ArgumentNullException.
			this.bytes = value.ToArray( );
		}

		#region Implementation of IEnumerable

		public IEnumerator<byte> GetEnumerator( )
		{
			return ( (IEnumerable<byte>)this.bytes ).GetEnumerator( );
		}

		IEnumerator IEnumerable.GetEnumerator( )
		{
			return this.GetEnumerator( );
		}

		#endregion

		#region Methods

		/// <summary>
		/// Gets a byte from the octet string at the specified index.
		/// </summary>
		/// <param name="i"> The index. </param>
		/// <returns> The octet in the octet string at the specified index. </returns>
		public byte this[int i]
		{
			get { return this.bytes[i]; }
		}

		/// <summary>
		/// Returns the bytes of the octet string as an array.
		/// </summary>
		/// <returns> An array of bytes. </returns>
		public byte[] ToArray( )
		{
			// Returns a copy so callers cannot change the internal bytes.
			return (byte[])this.bytes.Clone( );
		}

		/// <summary>
		/// Returns the octet string as a hexidecimal string.
		/// </summary>
		public override string ToString( )
		{
			if ( this.bytes.Length == 0 ) {
				return "";
			}
			// Each byte becomes two uppercase hex digits, high nibble first: bytes 0x0A, 0xFF give
			// "0AFF".
			var chars = new char[this.bytes.Length * 2];
			for ( int i = 0; i < this.bytes.Length; i++ ) {
				byte b = this.bytes[i];
				int j = i * 2;
				chars[j] = HexChars[b >> 4];
				chars[j + 1] = HexChars[b & 0xF];
			}
			return new string( chars );
		}

		public override bool Equals( object obj )
		{
			var other = obj as OctetString;
			return other != null && this.Equals( other );
		}

		public bool Equals( OctetString other )
		{
			if ( ReferenceEquals( this, other ) ) {
				return true;
			}
            if( other == null )
            {
                return false;
            }

		    // Comparing lengths first skips the element walk when the sizes differ.
		    return this.bytes.Length == other.bytes.Length &&
		           this.bytes.SequenceEqual( other.bytes );
		}

		public static bool operator ==( OctetString a, OctetString b )
		{
			if ( ReferenceEquals( a, b ) ) {
				return true;
			}
            if( (object)a == null || (object)b == null )
            {
                return false;
            }

		    return a.bytes.Length == b.bytes.Length && a.bytes.SequenceEqual( b.bytes );
		}

		public static bool operator !=( OctetString a, OctetString b )
		{
			return !(a == b);
		}

		public override int GetHashCode( )
		{
			int value = -833665746;
			foreach ( byte octet in this.bytes ) {
				// Byte order matters, so { 1, 2 } and { 2, 1 } usually hash differently. Equal
				// contents always give equal hashes.
				value = unchecked(value * -1521134295 + octet);
			}

			return value;
		}

		#endregion

		#region Implementation of IDataTypeVisitable

		/// <summary>
		/// Accepts the specified visitor.
		/// </summary>
		/// <param name="visitor"></param>
		public void Accept( IDataTypeVisitor visitor )
		{
			visitor.Visit( this );
		}

		#endregion
	}
}
