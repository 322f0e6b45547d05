/*
 * Encodes BACnet data items as bytes through one BinaryWriter over a MemoryStream, in two families
 * of methods. The *AP methods write application-tagged items whose tag number comes from TagType.
 * The *CS methods write context-tagged items under a tag number the caller picks. Both build one
 * initial octet and pass it to WriteLengthHeader, then write the content, with integers trimmed to
 * the fewest octets and written big-endian by WriteBigEndian. WriteAnyCS and WriteListCS put open
 * and close tags around lists, and element encoders get this writer so their bytes land between
 * those tags.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace SolreTra.Garvevex.BACnet
{
	/// <summary>
	/// BACnet data item writer.
	/// </summary>
	public class BACnetWriter
	{
		/// <summary>
		/// Initial MemoryStream capacity in bytes for the parameterless constructor; the stream
		/// still grows past it as writes need.
		/// </summary>
		public const int DefaultCapacity = 500;

		protected BinaryWriter wrtr;

		public BACnetWriter()
			: this(DefaultCapacity) { }

		/// <summary>
		/// Initializes a new instance of the BACnetWriter class.
		/// </summary>
		public BACnetWriter(MemoryStream output)
		{
			this.wrtr = new BinaryWriter(output);
		}

		/// <summary>
		/// Initializes a new instance of the BACnetWriter class.
		/// </summary>
		public BACnetWriter(int initialCapacity)
			: this(new MemoryStream(initialCapacity))
		{ }

		protected BACnetWriter(BACnetWriter writer)
		{
			// Shares the other writer's BinaryWriter rather than opening a new stream, so both
			// append to the same bytes in call order.
			this.wrtr = writer.wrtr;
		}

		public Stream BaseStream
		{
			get { return this.wrtr.BaseStream; }
		}

        /// <summary>
        /// A new byte[] of all data written to the stream.
        /// </summary>
        public byte[] ToArray()
		{
            // The cast holds for every public constructor, since each wraps a MemoryStream;
            // MemoryStream.ToArray copies all bytes written, whatever the stream's current
            // position.
            return ((MemoryStream)this.wrtr.BaseStream).ToArray();
		}

		public void WriteNullAP()
		{
			// Null has no content octets, so a header with length 0 is its whole encoding.
			this.WriteApplicationHeader(TagType.Null, 0);
		}

		public void WriteBooleanAP(bool value)
		{
            // An application Boolean carries its value in the low bits of the tag octet with no
            // content octet, so true and false are single bytes differing only in bit 0;
            // WriteBooleanCS instead writes length 1 and a content byte.
            const byte applTag = ((byte)TagType.Boolean<<4)|0x0;
            this.wrtr.Write((byte)(value?applTag|0x1:applTag));
		}

		public void WriteUnsignedAP(byte value)
		{
			this.WriteApplicationHeader(TagType.Unsigned, 1);
			this.wrtr.Write(value);
		}

		public void WriteUnsignedAP(ushort value)
		{
			// Narrower overloads are tried first so every value goes out in the fewest octets: 200
			// passed as a ushort is written by the one-byte overload.
			if (value <= byte.MaxValue)
			{
				this.WriteUnsignedAP((byte)value);
				return;
			}

			this.WriteApplicationHeader(TagType.Unsigned, 2);
			this.WriteBigEndian(value, 2);
		}

		public void WriteUnsignedAP(uint value)
		{
			if (value <= byte.MaxValue)
			{
				this.WriteUnsignedAP((byte)value);
				return;
			}

			if (value <= ushort.MaxValue)
			{
				this.WriteUnsignedAP((ushort)value);
				return;
			}

			// Values above 0xFFFF take three octets unless they need a fourth: 70000 is 0x011170,
			// written as 01 11 70 with length 3, while 0x1000000 needs length 4.
			if (value > 0xffffff)
			{
				this.WriteApplicationHeader(TagType.Unsigned, 4);
				this.WriteBigEndian(value, 4);
				return;
			}

			this.WriteApplicationHeader(TagType.Unsigned, 3);
			this.WriteBigEndian(value, 3);
		}

		public void WriteUnsignedAP(int value)
		{
			// unchecked reinterprets the bits, so -1 is written as 0xFFFFFFFF in the four octets
			// FF FF FF FF rather than being rejected.
			this.WriteUnsignedAP(unchecked((uint) value));
		}

		public void WriteUnsignedAP(Enum value)
		{
			// Convert.ToUInt32 throws OverflowException for an enum member with a negative value.
			this.WriteUnsignedAP(Convert.ToUInt32(value));
		}

		public void WriteSignedAP(sbyte value)
		{
			this.WriteApplicationHeader(TagType.Signed, 1);
			// The cast sign-extends and WriteBigEndian keeps only the low octet: -2 becomes
			// 0xFFFFFFFE and is written as FE.
			this.WriteBigEndian((uint) value, 1);
		}

		public void WriteSignedAP(short value)
		{
			if (value >= sbyte.MinValue && value <= sbyte.MaxValue)
			{
				this.WriteSignedAP((sbyte)value);
				return;
			}

			this.WriteApplicationHeader(TagType.Signed, 2);
			this.WriteBigEndian((uint)value, 2);
		}

		public void WriteSignedAP(int value)
		{
			if (value >= sbyte.MinValue && value <= sbyte.MaxValue)
			{
				this.WriteSignedAP((sbyte)value);
				return ;
			}

			if (value >= short.MinValue && value <= short.MaxValue)
			{
				this.WriteSignedAP((short)value);
				return ;
			}

			// Three signed octets cover -0x800000 to 0x7FFFFF, and anything outside needs four;
			// 100000 is written as 01 86 A0, while -200 has already taken the two-octet path as FF
			// 38.
			if (value > 0x7fffff || value < -0x800000)
			{
				this.WriteApplicationHeader(TagType.Signed, 4);
				this.WriteBigEndian((uint)value, 4);
				return ;
			}

			this.WriteApplicationHeader(TagType.Signed, 3);
			this.WriteBigEndian((uint)value, 3);
		}

		public void WriteRealAP(float value)
		{
			this.WriteApplicationHeader(TagType.Real, 4);
			this.WriteReal(value);
		}

		public void WriteDoubleAP(double value)
		{
			this.WriteApplicationHeader(TagType.Double, 8);
			this.WriteDouble(value);
		}

		public void WriteBitStringAP(BitString value)
		{
            byte[] bytes = value.GetBytes();
			// The length counts the unused-bits octet plus the data octets: a 10-bit string has
			// two data octets and 6 unused bits, so it gets length 3 and content 06 followed by
			// those two octets.
			this.WriteApplicationHeader(TagType.BitString, (uint) (bytes.Length + 1));
			this.wrtr.Write(value.UnusedBits);
			this.wrtr.Write(bytes);
		}

        /// <summary>
        /// Writes enumerated type with the following tag.
        /// Type of int simply for ease of use. per the standard, it should be unsigned.
        /// </summary>
		public void WriteEnumAP(int val)
		{
            uint value = (uint)val;
			this.WriteEnumAP(value);
		}

        public void WriteEnumAP(uint value)
        {
            // Values are written in the fewest octets that hold them, from one up to four.
            if (value <= byte.MaxValue)
            {
                this.WriteApplicationHeader(TagType.Enumerated, 1);
                this.wrtr.Write((byte)value);
                return;
            }

            if (value <= ushort.MaxValue)
            {
                this.WriteApplicationHeader(TagType.Enumerated, 2);
                this.WriteBigEndian(value, 2);
                return;
            }

            if (value > 0xffffff)
            {
                this.WriteApplicationHeader(TagType.Enumerated, 4);
                this.WriteBigEndian(value, 4);
                return;
            }

            this.WriteApplicationHeader(TagType.Enumerated, 3);
            this.WriteBigEndian(value, 3);
        }

		public void WriteEnumAP(Enum val)
		{
			uint value = Convert.ToUInt32(val);
			this.WriteEnumAP(value);
		}

		public void WriteDateAP(BACnetDate value)
		{
			this.WriteApplicationHeader(TagType.Date, 4);
			this.WriteDate(value);
		}

		private void WriteReal(float value)
		{
			byte[] bytes = BitConverter.GetBytes(value);

			// BitConverter yields host byte order; reversing on little-endian hosts puts the IEEE
			// 754 octets most significant first, so 1.0f is written as 3F 80 00 00.
			if (this.IsLittleEndian)
				Array.Reverse(bytes, 0, 4);

			this.wrtr.Write(bytes);
		}

		private void WriteDouble(double value)
		{
			byte[] bytes = BitConverter.GetBytes(value);

			if (this.IsLittleEndian)
				Array.Reverse(bytes, 0, 8);

			this.wrtr.Write(bytes);
		}

		private void WriteDate(BACnetDate value)
		{
			// Fields go out in year, month, day-of-month, day-of-week order, matching the length 4
			// that WriteDateAP and WriteDateCS declare.
			wrtr.Write(value.Year);
			wrtr.Write(value.Month);
			wrtr.Write(value.DayOfMonth);
			wrtr.Write(value.DayOfWeek);
		}

		public void WriteTimeAP(BACnetTime value)
		{
			this.WriteApplicationHeader(TagType.Time, 4);
			this.WriteTime(value);
		}

		private void WriteTime(BACnetTime value)
		{
			wrtr.Write(value.Hour);
			wrtr.Write(value.Minute);
			wrtr.Write(value.Second);
			wrtr.Write(value.Hundredth);
		}

		public void WriteObjectIdentifierAP(ObjectIdentifier value)
		{
			this.WriteApplicationHeader(TagType.ObjectIdentifier, 4);
			this.WriteObjectIdentifier(value);
		}

		private void WriteObjectIdentifier(ObjectIdentifier value)
		{
			// ToUInt32 packs the identifier into one 32-bit number, which is then written most
			// significant octet first.
			byte[] bytes = BitConverter.GetBytes(value.ToUInt32());

			if(this.IsLittleEndian)
				Array.Reverse(bytes, 0, 4);

            // Unsigned integer but identifier is written as an octet string
			this.wrtr.Write(bytes);
		}

		public void WriteOctetStringAP(OctetString value)
		{
			// The null check comes before the header, so a failure writes nothing at all.
			if (value == null)
				throw new ArgumentNullException("value", "Can't encode a null OctetString");

			this.WriteApplicationHeader(TagType.OctetString, (uint)value.Length);
			this.wrtr.Write(value.GetBytes());
		}

		public void WriteStringAP(string value)
		{
			if (value == null)
				value = string.Empty;

			UnicodeEncoding encoding = new UnicodeEncoding(bigEndian: true, byteOrderMark: false);
			// One is added for the character-set octet written before the text: "AB" is 4 UTF-16BE
			// bytes, so length 5 goes out as an extended-length header, then 04 and 00 41 00 42;
			// an empty or null string writes length 1 and the single 04.
			uint len = (uint)encoding.GetByteCount(value) + 1;
			this.WriteApplicationHeader(TagType.CharacterString, len);

			//format for UTF-16
			this.wrtr.Write((byte)4);
			this.wrtr.Write(encoding.GetBytes(value));
		}

		/// <summary>
		/// JalberioList values are not handled here and fall to the exception; WriteAnyCS is the
		/// method that writes lists.
		/// </summary>
		public void WriteAnyAP(BACnetValue value)
		{
			switch (value.TagType)
			{
				case TagType.Null:
					this.WriteNullAP();
					break;
				case TagType.Boolean:
					this.WriteBooleanAP(value.ToBoolean());
					break;
				case TagType.Unsigned:
					this.WriteUnsignedAP(value.ToUnsigned());
					break;
				case TagType.Signed:
					this.WriteSignedAP(value.ToSigned());
					break;
				case TagType.Real:
					this.WriteRealAP(value.ToSingle());
					break;
				case TagType.Double:
					this.WriteDoubleAP(value.ToDouble());
					break;
				case TagType.CharacterString:
					// No string accessor exists, and ToString returns the stored text for a
					// CharacterString.
					this.WriteStringAP(value.ToString());
					break;
				case TagType.BitString:
					this.WriteBitStringAP(value.ToBitString());
					break;
				case TagType.Enumerated:
					this.WriteEnumAP(value.ToEnum());
					break;
				case TagType.Date:
					this.WriteDateAP(value.ToDate());
					break;
				case TagType.Time:
					this.WriteTimeAP(value.ToTime());
					break;
				case TagType.ObjectIdentifier:
					this.WriteObjectIdentifierAP(value.ToObjectIdentifier());
					break;
				case TagType.OctetString:
					this.WriteOctetStringAP(value.ToOctetString());
					break;
				default:
					throw new BACnetException("Unexpected data type in WriteAny");
			}
		}

		/// <summary>
		/// Write an application tag and length according to {BACnet 107/20} 20.2
		/// </summary>
		private void WriteApplicationHeader(TagType type, uint length)
		{
			byte tagNumber = (byte)type;
			// The tag number fills the high nibble and the class bit stays clear, which is what
			// tells these headers apart from context headers built by MakeInitialTagCS.
			byte initial = (byte)(tagNumber << 4);
            this.WriteLengthHeader(initial, length, 0);
		}

		public void WriteNullCS(byte tag)
		{
			this.WriteContextSpecificHeader(tag, 0);
		}

		public void WriteBooleanCS(bool value, byte tag)
		{
			this.WriteContextSpecificHeader(tag, 1);
			// Unlike WriteBooleanAP, the value is a content octet, 1 for true and 0 for false,
			// after a length of 1.
			this.wrtr.Write(Convert.ToByte(value));
		}

		/// <summary>
		/// N.B. - This is just a convenience to save the cast, the standard expresses enum types
		/// with the same size as unsigned ints so this should be fine for writting those as well.
		/// </summary>
		public void WriteUnsignedCS(int value, byte tagNumber)
		{
			this.WriteUnsignedCS(unchecked((uint)value), tagNumber);
		}

		public void WriteUnsignedCS(byte value, byte tag)
		{
			this.WriteContextSpecificHeader(tag, 1);
			this.wrtr.Write(value);
		}

		public void WriteUnsignedCS(ushort value, byte tag)
		{
			if (value <= byte.MaxValue)
			{
				this.WriteUnsignedCS((byte)value, tag);
				return;
			}

			this.WriteContextSpecificHeader(tag, 2);
			this.WriteBigEndian(value, 2);
		}

		public void WriteUnsignedCS(uint value, byte tag)
		{
			if (value <= byte.MaxValue)
			{
				this.WriteUnsignedCS((byte)value, tag);
				return;
			}

			if (value <= ushort.MaxValue)
			{
				this.WriteUnsignedCS((ushort)value, tag);
				return;
			}

			if (value > 0xffffff)
			{
				this.WriteContextSpecificHeader(tag, 4);
				this.WriteBigEndian(value, 4);
				return;
			}

			this.WriteContextSpecificHeader(tag, 3);
			this.WriteBigEndian(value, 3);
		}

		public void WriteSignedCS(sbyte value, byte tag)
		{
			this.WriteContextSpecificHeader(tag, 1);
			// BinaryWriter writes the sbyte's two's-complement octet directly, the same byte
			// WriteSignedAP gets through WriteBigEndian.
			this.wrtr.Write(value);
		}

		public void WriteSignedCS(short value, byte tag)
		{
			if (value >= sbyte.MinValue && value <= sbyte.MaxValue)
			{
				this.WriteSignedCS((sbyte)value, tag);
				return;
			}

			this.WriteContextSpecificHeader(tag, 2);
			this.WriteBigEndian((uint)value, 2);
		}

		public void WriteSignedCS(int value, byte tag)
		{
			if (value >= sbyte.MinValue && value <= sbyte.MaxValue)
			{
				this.WriteSignedCS((sbyte)value, tag);
				return;
			}

			if (value >= short.MinValue && value <= short.MaxValue)
			{
				this.WriteSignedCS((short)value, tag);
				return;
			}

			if (value > 0x7fffff || value < -0x800000)
			{
				this.WriteContextSpecificHeader(tag, 4);
				this.WriteBigEndian((uint)value, 4);
				return;
			}

			this.WriteContextSpecificHeader(tag, 3);
			this.WriteBigEndian((uint)value, 3);
		}

		public void WriteEnumCS(ushort value, byte tag)
		{
			// Context enums take at most two octets here; WriteEnumCS(Enum) checks the range
			// before delegating.
			if (value <= byte.MaxValue)
			{
				this.WriteContextSpecificHeader(tag, 1);
				this.wrtr.Write((byte)value);
				return;
			}

			this.WriteContextSpecificHeader(tag, 2);
			this.WriteBigEndian(value, 2);
		}

		public void WriteEnumCS(Enum value, byte tag)
		{
			uint val = Convert.ToUInt32(value);
            // Out-of-range values are rejected before any byte is written, leaving the stream
            // unchanged.
            if (val > ushort.MaxValue)
                throw new ArgumentException("value must have an integral value < UInt16.MaxValue", "value");

			this.WriteEnumCS((ushort)val, tag);
		}

		public void WriteRealCS(float value, byte tag)
		{
			this.WriteContextSpecificHeader(tag, 4);
			this.WriteReal(value);
		}

		public void WriteDoubleCS(double value, byte tag)
		{
			this.WriteContextSpecificHeader(tag, 8);
			this.WriteDouble(value);
		}

		public void WriteOctetStringCS(OctetString value, byte tag)
		{
			if (value == null)
				throw new ArgumentNullException("value", "Can't encode a null OctetString");

			this.WriteContextSpecificHeader(tag, (uint)value.Length);
			this.wrtr.Write(value.GetBytes());
		}

		public void WriteBitStringCS(BitString value, byte tag)
		{
            byte[] bytes = value.GetBytes();
			this.WriteContextSpecificHeader(tag, (uint) (bytes.Length + 1));
			this.wrtr.Write(value.UnusedBits);
			this.wrtr.Write(bytes);
		}

		public void WriteStringCS(string value, byte tag)
		{
			if (value == null)
				value = string.Empty;

			UnicodeEncoding encoding = new UnicodeEncoding(bigEndian: true, byteOrderMark: false);
			uint len = (uint)encoding.GetByteCount(value) + 1;
			this.WriteContextSpecificHeader(tag, len);

			//format for UTF-16
			this.wrtr.Write((byte)4);
			byte[] temp = encoding.GetBytes(value);
			this.wrtr.Write(temp);
		}

		public void WriteDateCS(BACnetDate value, byte tag)
		{
			this.WriteContextSpecificHeader(tag, 4);
			this.WriteDate(value);
		}

		public void WriteTimeCS(BACnetTime value, byte tag)
		{
			this.WriteContextSpecificHeader(tag, 4);
			this.WriteTime(value);
		}

		public void WriteObjectIdentifierCS(ObjectIdentifier value, byte tag)
		{
			this.WriteContextSpecificHeader(tag, 4);
			this.WriteObjectIdentifier(value);
		}

		/// <summary>
		/// Writes an open tag, inner values, and a close tag
		/// </summary>
		public void WriteAnyCS(BACnetValue value, byte tagNumber)
		{
			this.WriteOpenCS(tagNumber);
			// A list's elements share one open and close pair; nested lists recurse with tagNumber
			// + 1, so a list under tag 3 holding a list gives open 3, open 4, inner items, close
			// 4, close 3, while scalar elements are application-tagged.
			if (value.TagType == TagType.JalberioList)
			{
				foreach (var listValue in value.ToList())
				{
					if (listValue.IsList)
						this.WriteAnyCS(listValue, (byte)(tagNumber + 1));
					else
						this.WriteAnyAP(listValue);
				}
			}
			else
			{
				this.WriteAnyAP(value);
			}
			this.WriteCloseCS(tagNumber);
		}

		public void WriteListCS<T>(byte tagNumber, BACnetEncodableList<T> list)
		{
			WriteListCS<T>(tagNumber, list, list.ElementEncoder);
		}

		public void WriteListCS<T>(byte tagNumber, IEnumerable<T> list, IBACnetEncoder<T> elementEncoder)
		{
			this.WriteOpenCS(tagNumber);
			foreach (var item in list)
			{
				// Each encoder gets this writer, so its bytes land between the open tag written
				// before the loop and the close tag after it.
				elementEncoder.Encode(item, this);
			}
			this.WriteCloseCS(tagNumber);
		}

		public void WriteListCS<T>(byte tagNumber, IEnumerable<T> list)
		{
			// Uses the default encoder that BACnetEncoder.GetDefault returns for T.
			WriteListCS<T>(tagNumber, list, BACnetEncoder.GetDefault<T>());
		}

		public void WriteOpenCS(byte tagNumber)
		{
			this.WriteTypeTag(tagNumber, Tag.Open);
		}

		public void WriteCloseCS(byte tagNumber)
		{
			this.WriteTypeTag(tagNumber, Tag.Close);
		}

		private void WriteTypeTag(byte tagNumber, byte type)
		{
			if (tagNumber == Tag.InvalidNumber)
				throw new BACnetException("Cannot use a tag number of 255");

			byte initial = MakeInitialTagCS(tagNumber);
			// Open and close markers occupy the low bits where a length would otherwise go, so no
			// length octets follow.
			initial |= type;

			this.wrtr.Write(initial);

			// A tag number too large for the nibble follows as its own octet.
			if (tagNumber >= Tag.ExtendedNumber)
				this.wrtr.Write(tagNumber);
		}

		private static byte MakeInitialTagCS(byte tagNumber)
		{
			byte initial;

			// Small numbers fill the high nibble, larger ones put 0xF0 there as the extended
			// marker, and Tag.ClassMask marks the tag as context-specific.
			if (tagNumber < Tag.ExtendedNumber)
				initial = (byte)(tagNumber << 4);
			else
				initial = 0xf0;

			initial |= Tag.ClassMask;
			return initial;
		}

		protected void WriteContextSpecificHeader(byte tagNumber, uint length)
		{
            byte initial = MakeInitialTagCS(tagNumber);
            // Passing the tag number lets WriteLengthHeader place the extended tag octet straight
            // after the initial octet and before any length octets.
            WriteLengthHeader(initial, length, tagNumber); 
		}

		/// <param name="csTagNumber">if nonzero, will write this byte after initial</param>
		private void WriteLengthHeader(byte initial, uint length, byte csTagNumber)
		{
			// Lengths 0 to 4 fit in the low bits of the initial octet itself.
			if (length <= 4)
			{
                //Just a write a 0,1,2,3,4 into the low bit
				initial |= (byte)length;
				this.wrtr.Write(initial);
                if (csTagNumber >= Tag.ExtendedNumber)
                    this.wrtr.Write(csTagNumber);

				return;
			}


			// Longer lengths set the extended marker in the initial octet; any extended tag octet
			// must come next, ahead of the length octets, or the header reads differently.
			initial |= Tag.ExtendedLVT;
			this.wrtr.Write(initial);
            if (csTagNumber >= Tag.ExtendedNumber)
                this.wrtr.Write(csTagNumber);


			// The length then goes out as one octet below Tag.ExtendedLength16, as that marker
			// plus two octets up to 65535, or as Tag.ExtendedLength32 plus four: 300 becomes the
			// 16-bit marker followed by 01 2C.
			if (length < Tag.ExtendedLength16)
			{
				this.wrtr.Write((byte)length);
				return;
			}

			if (length <= ushort.MaxValue)
			{
				this.wrtr.Write(Tag.ExtendedLength16);
				this.WriteBigEndian((ushort)length, 2);
				return;
			}

			this.wrtr.Write(Tag.ExtendedLength32);
			this.WriteBigEndian(length, 4);
		}

		private void WriteBigEndian(uint value, int length)
		{
			if (this.IsLittleEndian)
			{
				var bytes = BitConverter.GetBytes(value);

				// On little-endian hosts index 0 holds the least significant octet, so counting
				// down from length-1 writes the low octets most significant first: 0x0186A0 with
				// length 3 gives 01 86 A0, and the high octet is dropped.
				for (int i = length - 1; i >= 0; --i)
				{
					this.wrtr.Write(bytes[i]);
				}

				return;
			}

			// On big-endian hosts every integer and length write through here throws
			// NotSupportedException.
			throw new NotSupportedException("This method is not supported on big endian architecture");
		}

		/// <summary>
		/// A subclass override changes the byte reversal in WriteReal, WriteDouble and
		/// WriteObjectIdentifier, and whether WriteBigEndian runs at all.
		/// </summary>
		protected virtual bool IsLittleEndian
		{
			get { return BitConverter.IsLittleEndian; }
		}
	}
}
