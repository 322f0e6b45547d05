namespace SolreTra.Garvevex.BACnet
{
	using Garvevex.BACnet;
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Diagnostics.Contracts;
	using System.Reflection;

	#region ClassBACnetEncoder
	/// <summary>
	/// Provides a factory for creating encoders or encoding/decoding an instance of T to a byte[]
	/// Implementing IBACnetEncoder{T} or IBACnetEncodable{T} prevents the need for writing an
	/// encoder.
	/// </summary>
	public static class BACnetEncoder
	{
		private static readonly BACnetEncoderCache Cache;

		/// <summary>
		/// These registrations are looked up by exact type. Re-adding a type replaces its earlier
		/// encoder.
		/// </summary>
		static BACnetEncoder()
		{
			Cache = new BACnetEncoderCache();
			Cache.Add(new BooleanBACnetEncoder());
			Cache.Add(new ByteBACnetEncoder());
			Cache.Add(new DoubleBACnetEncoder());
			Cache.Add(new Int16BACnetEncoder());
			Cache.Add(new Int32BACnetEncoder());
			Cache.Add(new SByteBACnetEncoder());
			Cache.Add(new SingleBACnetEncoder());
			Cache.Add(new StringBACnetEncoder());
			Cache.Add(new UInt16BACnetEncoder());
			Cache.Add(new UInt32BACnetEncoder());
			Cache.Add(new BACnetDateEncoder());
			Cache.Add(new BACnetTimeEncoder());
			Cache.Add(new ObjectIdentifierBACnetEncoder());
			Cache.Add(new BitStringBACnetEncoder());
			Cache.Add(new OctetStringBACnetEncoder());
		}

		/// <summary>
		/// Returns an instance of the encoder for type T.
		/// </summary>
		/// <typeparam name="T">The type that the returned encoder can encoode/decode.</typeparam>
		/// <returns>An encoder for T.</returns>
		public static IBACnetEncoder<T> GetDefault<T>()
		{
			IBACnetEncoder<T> encoder;

			// Registered encoders win over the enum and IBACnetEncodable fallbacks.
			if (Cache.TryLookup(out encoder))
			{
				return encoder;
			}

			var defaultType = typeof(T);

			if (defaultType.IsEnum)
			{
				// Enum encoders are created anew on each call and are not cached. The constructor
				// rejects long and ulong backing types.
				return new EnumBACnetEncoder<T>();
			}

			if (typeof(IBACnetEncodable<T>).IsAssignableFrom(defaultType))
			{
				// T must have a public parameterless constructor. A throwaway instance is created
				// only to obtain its encoder.
				return ((IBACnetEncodable<T>)Activator.CreateInstance(defaultType)).GetEncoder();
			}

			throw new ArgumentException("No default encoder for '" + defaultType + "'.");
		}

		/// <summary>
		/// GetEnumBACnetEncoder - Returns the pre-written encoder for the enum type passed in
		/// </summary>
		public static IBACnetEncoder<T> GetEnumBACnetEncoder<T>()
		{
			var enumType = typeof(T);

			// For a real enum type this delegates to GetDefault. The switch below handles only
			// plain ushort, uint and int types.
			if (enumType.IsEnum)
			{
				return GetDefault<T>();
			}

			switch (Type.GetTypeCode(enumType))
			{
				case TypeCode.UInt16:
					// These casts succeed only when T is exactly the matching primitive type,
					// which the type-code switch guarantees.
					return new EnumU16BACnetEncoder() as IBACnetEncoder<T>;
				case TypeCode.UInt32:
					return new EnumU32BACnetEncoder() as IBACnetEncoder<T>;
				case TypeCode.Int32:
					return new Enum32BACnetEncoder() as IBACnetEncoder<T>;
				default:
					throw new NotSupportedException("Only enums with a backing type of uint, ushort, and int are supported.");
			}
		}

		private sealed class EnumBACnetEncoder<T> : BACnetEncoder<T>
		{
			private readonly TypeCode underlyingTypeCode;

			public EnumBACnetEncoder()
			{
				this.underlyingTypeCode = Type.GetTypeCode(Enum.GetUnderlyingType(typeof(T)));

				if (this.underlyingTypeCode == TypeCode.Int64 || this.underlyingTypeCode == TypeCode.UInt64)
				{
					throw new NotSupportedException("Enums based on long or ulong are not supported");
				}
			}

			public override void Encode(T data, BACnetWriter writer)
			{
				// The value is written as an enumerated application tag through the Enum overload.
				writer.WriteEnumAP(data as Enum);
			}

			public override T Decode(BACnetReader reader)
			{
				// ChangeType yields the underlying integral type, not the enum itself, so the
				// unboxing cast to T depends on how the runtime treats enums and their underlying
				// integers.
				return (T)Convert.ChangeType(reader.ReadEnumAP(), this.underlyingTypeCode, null);
			}
		}

		private sealed class EnumU16BACnetEncoder : BACnetEncoder<ushort>
	{
			public override void Encode(ushort data, BACnetWriter writer)
			{
				writer.WriteEnumAP(data);
			}

			public override ushort Decode(BACnetReader reader)
			{
				return (ushort)reader.ReadEnumAP();
			}
		}

		private sealed class EnumU32BACnetEncoder : BACnetEncoder<uint>
	{
			public override void Encode(uint data, BACnetWriter writer)
			{
				writer.WriteEnumAP(data);
			}

			public override uint Decode(BACnetReader reader)
			{
				return reader.ReadEnumAP();
			}
		}

		private sealed class Enum32BACnetEncoder : BACnetEncoder<int>
	{
			public override void Encode(int data, BACnetWriter writer)
			{
				writer.WriteEnumAP(data);
			}

			public override int Decode(BACnetReader reader)
			{
				return (int)reader.ReadEnumAP();
			}
		}

		private sealed class BooleanBACnetEncoder : BACnetEncoder<bool>
	{
			public override void Encode(bool data, BACnetWriter writer)
			{
				writer.WriteBooleanAP(data);
			}

			public override bool Decode(BACnetReader reader)
			{
				return reader.ReadBooleanAP();
			}
		}

		private sealed class ByteBACnetEncoder : BACnetEncoder<byte>
	{
			public override void Encode(byte data, BACnetWriter writer)
			{
				writer.WriteUnsignedAP(data);
			}

			public override byte Decode(BACnetReader reader)
			{
				// The decoded unsigned value is narrowed by a cast. In an unchecked context,
				// values above 255 keep only their low byte instead of failing.
				return (byte)reader.ReadUnsignedAP();
			}
		}

		private sealed class DoubleBACnetEncoder : BACnetEncoder<double>
	{
			public override void Encode(double data, BACnetWriter writer)
			{
				writer.WriteDoubleAP(data);
			}

			public override double Decode(BACnetReader reader)
			{
				return reader.ReadDoubleAP();
			}
		}

		private sealed class Int16BACnetEncoder : BACnetEncoder<short>
	{
			public override void Encode(short data, BACnetWriter writer)
			{
				writer.WriteSignedAP(data);
			}

			public override short Decode(BACnetReader reader)
			{
				// Narrowing is unchecked here as well, so out-of-range signed values wrap.
				return (short)reader.ReadSignedAP();
			}
		}

		private sealed class UInt16BACnetEncoder : BACnetEncoder<ushort>
	{
			public override void Encode(ushort data, BACnetWriter writer)
			{
				writer.WriteUnsignedAP(data);
			}

			public override ushort Decode(BACnetReader reader)
			{
				return (ushort)reader.ReadUnsignedAP();
			}
		}

		private sealed class UInt32BACnetEncoder : BACnetEncoder<uint>
	{
			public override void Encode(uint data, BACnetWriter writer)
			{
				writer.WriteUnsignedAP(data);
			}

			public override uint Decode(BACnetReader reader)
			{
				return reader.ReadUnsignedAP();
			}
		}

		private sealed class Int32BACnetEncoder : BACnetEncoder<int>
	{
			public override void Encode(int data, BACnetWriter writer)
			{
				writer.WriteSignedAP(data);
			}

			public override int Decode(BACnetReader reader)
			{
				return reader.ReadSignedAP();
			}
		}

		private sealed class SByteBACnetEncoder : BACnetEncoder<sbyte>
	{
			public override void Encode(sbyte data, BACnetWriter writer)
			{
				writer.WriteSignedAP(data);
			}

			public override sbyte Decode(BACnetReader reader)
			{
				return (sbyte)(reader.ReadSignedAP());
			}
		}

		private sealed class SingleBACnetEncoder : BACnetEncoder<float>
	{
			public override void Encode(float data, BACnetWriter writer)
			{
				writer.WriteRealAP(data);
			}

			public override float Decode(BACnetReader reader)
			{
				return reader.ReadRealAP();
			}
		}

		private sealed class StringBACnetEncoder : BACnetEncoder<string>
	{
			public override void Encode(string data, BACnetWriter writer)
			{
				writer.WriteStringAP(data);
			}

			public override string Decode(BACnetReader reader)
			{
				return reader.ReadStringAP();
			}
		}

		private sealed class BACnetTimeEncoder : BACnetEncoder<BACnetTime>
	{
			public override void Encode(BACnetTime data, BACnetWriter writer)
			{
				writer.WriteTimeAP(data);
			}

			public override BACnetTime Decode(BACnetReader reader)
			{
				return reader.ReadTimeAP();
			}
		}

		private sealed class BACnetDateEncoder : BACnetEncoder<BACnetDate>
	{
			public override void Encode(BACnetDate data, BACnetWriter writer)
			{
				writer.WriteDateAP(data);
			}

			public override BACnetDate Decode(BACnetReader reader)
			{
				return reader.ReadDateAP();
			}
		}

		private sealed class ObjectIdentifierBACnetEncoder : BACnetEncoder<ObjectIdentifier>
		{
			public override void Encode(ObjectIdentifier data, BACnetWriter writer)
			{
				writer.WriteObjectIdentifierAP(data);
			}

			public override ObjectIdentifier Decode(BACnetReader reader)
			{
				return reader.ReadObjectIdentifierAP();
			}
		}

		private sealed class BitStringBACnetEncoder : BACnetEncoder<BitString>
		{
			public override void Encode(BitString data, BACnetWriter writer)
			{
				writer.WriteBitStringAP(data);
			}

			public override BitString Decode(BACnetReader reader)
			{
				return reader.ReadBitStringAP();
			}
		}

		private sealed class OctetStringBACnetEncoder : BACnetEncoder<OctetString>
	{
			public override void Encode(OctetString data, BACnetWriter writer)
			{
				writer.WriteOctetStringAP(data);
			}

			public override OctetString Decode(BACnetReader reader)
			{
				return reader.ReadOctetStringAP();
			}
		}

		/// <summary>
		/// A 'map' from Type to IBACnetEncoder.
		/// </summary>
		private sealed class BACnetEncoderCache
	{
			private readonly Dictionary<Type, object> defaultEncoders = new Dictionary<Type, object>();

			/// <summary>
			/// Add a new encoder to the cache.
			/// </summary>
			/// <typeparam name="T">The type that the encoder encodes.</typeparam>
			/// <param name="defaultEncoderForT">The encoder.</param>
			public void Add<T>(IBACnetEncoder<T> defaultEncoderForT)
			{
				// Keys are exact types, so no base-type or interface lookup happens.
				this.defaultEncoders[typeof(T)] = defaultEncoderForT;
			}

			/// <summary>
			/// Try to lookup an encoder from the cache.
			/// </summary>
			/// <typeparam name="T">The type.</typeparam>
			/// <param name="defaultEncoder">The encoder that was found.</param>
			/// <returns>T/F.</returns>
			[SuppressMessage("Microsoft.Design", "CA1021:AvoidOutParameters", Justification = "This is an internal class, the out parameter seems reasonable.")]
			public bool TryLookup<T>(out IBACnetEncoder<T> defaultEncoder)
			{
				object encoder;
				if (this.defaultEncoders.TryGetValue(typeof(T), out encoder))
				{
					// This cast always succeeds because Add stores each encoder under the same T
					// it implements.
					defaultEncoder = (IBACnetEncoder<T>)encoder;
					return true;
				}

				defaultEncoder = null;
				return false;
			}
		}
	}
	#endregion Class BACnetEncoder

	#region BACnetEncoder{T}
	/// <summary>
	/// Provides a helper base class for encoding a type T.
	/// </summary>
	/// <typeparam name="T">The type to encode.</typeparam>
	public abstract class BACnetEncoder<T> : IBACnetEncoder<T>
	{
		/// <summary>
		/// Encode the 'data' into the 'writer'.
		/// </summary>
		/// <param name="data">T.</param>
		/// <param name="writer">A BACnet writer.</param>
		public abstract void Encode(T data, BACnetWriter writer);

		/// <summary>
		/// Decode the 'reader' into an instance of T.
		/// </summary>
		/// <param name="reader">A BACnet reader.</param>
		/// <returns>T.</returns>
		public abstract T Decode(BACnetReader reader);

		/// <summary>
		/// Encodes the specified data.
		/// </summary>
		/// <param name="data">The data.</param>
		/// <returns>A byte[].</returns>
		public byte[] Encode(T data)
		{
			// Null is rejected before writing. For value types this check is always false.
			if (data == null)
			{
				throw new ArgumentNullException(nameof(data));
			}

			var writer = new BACnetWriter();
			this.Encode(data, writer);
			return writer.ToArray();
		}

		/// <summary>
		/// Decodes the specified payload.
		/// </summary>
		/// <param name="payload">The payload.</param>
		/// <returns>An instance of type T.</returns>
		public T Decode(byte[] payload)
		{
			// A fresh reader over the whole payload is used. Trailing bytes after one value are
			// ignored.
			return this.Decode(new BACnetReader(payload));
		}
	}
	#endregion BACnetEncoder{T}

	#region BACnetException

	/// <summary>
	/// An exception that explains what happened during a BACnet encode/decode.
	/// </summary>
	/// <remarks>This exception contains the bytes as well as the position of the stream.</remarks>
	public class BACnetException : Exception
	{
		private readonly System.IO.MemoryStream buffer;

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetException" /> class.
		/// </summary>
		/// <param name="buffer">The buffer.</param>
		public BACnetException(System.IO.MemoryStream buffer)
		{
			this.buffer = buffer;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetException" /> class.
		/// </summary>
		/// <param name="message">The message.</param>
		public BACnetException(string message)
			: base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetException" /> class.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="buffer">The buffer.</param>
		public BACnetException(string message, System.IO.MemoryStream buffer)
			: base(message)
		{
			this.buffer = buffer;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetException" /> class.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="buffer">The buffer.</param>
		/// <param name="innerException">The inner exception.</param>
		public BACnetException(string message, System.IO.MemoryStream buffer, Exception innerException)
			: base(message, innerException)
		{
			this.buffer = buffer;
		}

		/// <summary>
		/// The current position in the buffer.
		/// </summary>
		/// <returns>The position in the memory stream when the exception occured.</returns>
		public long BytesIndex
		{
			get
			{
				// Without a buffer this returns -1. Otherwise it returns the stream position when
				// read, which can move if the stream is reused.
				return this.buffer == null ? (long)-1 : this.buffer.Position;
			}
		}

		/// <summary>
		/// Returns the buffer as an array of bytes.
		/// </summary>
		/// <returns>The bytes that were in the buffer during decoding.</returns>
		public byte[] Bytes
		{
			get
			{
				// ToArray copies the whole stream regardless of the current position.
				return this.buffer == null ? new byte[0] : this.buffer.ToArray();
			}
		}

		/// <summary>
		/// A string representation of the exception.
		/// </summary>
		/// <returns>A string representygin the exception.</returns>
		public override string ToString()
		{
			// An empty buffer returns early here. The loop below reads the last byte unguarded, so
			// it needs at least one byte.
			if (this.buffer == null || !this.buffer.CanRead || this.buffer.Length == 0)
			{
				return base.ToString();
			}

			var str = new System.Text.StringBuilder();
			str.Append(this.Message);
			str.Append("\nException occurred in the following bytes at (or just before) index: " + BytesIndex);

			var bytes = this.Bytes;
			var i = 0;
			// All bytes but the last are printed with a trailing ", ", and a new line starts every
			// 10 bytes. For example 12 bytes print as a row of 10 and then a row of 2.
			for (; i < bytes.Length - 1; i++)
			{
				var b = bytes[i];
				if (i % 10 == 0)
				{
					str.Append('\n');
				}
				str.Append("0x" + b.ToString("X2") + ", ");
			}
			// After the loop, i equals Length-1, so this is the final byte, printed without a
			// comma.
			var lastByte = bytes[i];
			if (i % 10 == 0)
			{
				str.Append('\n');
			}
			str.Append("0x" + lastByte.ToString("X2") + "\n");
			str.Append(this.StackTrace);
			if (this.InnerException != null)
			{
				str.Append(this.InnerException.ToString());
			}
			return str.ToString();
		}
	}

	#endregion BACnetException
}
