namespace SolreTra.Garvevex.BACnet
{
	using System;
	using System.Collections.Generic;
	using System.Collections.ObjectModel;
	using System.Diagnostics.CodeAnalysis;
	using System.Text;

	/// <summary>
	/// Provides a read-only list of elements that wrap other elements that can themselves be encoded
	/// and decoded.
	/// </summary>
	/// <typeparam name="T">The elements that are to be wrapped.</typeparam>
	/// <remarks>This class uses an encoder to encode/decode each of the items in the list.</remarks>
	public partial class BACnetEncodableList<T> : ReadOnlyCollection<T>, IBACnetEncodable<BACnetEncodableList<T>>, IEquatable<BACnetEncodableList<T>>
	{
		/// <summary>
		/// This is a shared zero-length backing array for every empty list of T. It is safe to
		/// share because the collection is read-only.
		/// </summary>
		private static readonly T[] EmptyList = new T[0];

		private readonly Encoder encoder;

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetEncodableList{T}" /> class.
		/// </summary>
		/// <remarks>The list will be empty.</remarks>
		public BACnetEncodableList()
			: this(EmptyList, BACnetEncoder.GetDefault<T>(), false)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetEncodableList{T}" /> class.
		/// </summary>
		/// <param name="list">The collection of <typeparamref name="T" />.</param>
		/// <remarks>This constructor will get the default BACnetEncoder for T using reflection.</remarks>
		public BACnetEncodableList(IList<T> list)
			: this(list, BACnetEncoder.GetDefault<T>())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetEncodableList{T}" /> class.
		/// </summary>
		/// <param name="list">The collection of <typeparamref name="T" />.</param>
		/// <param name="elementEncoder">The <see cref="IBACnetEncoder{T}" /> that should be used.</param>
		public BACnetEncodableList(IList<T> list, IBACnetEncoder<T> elementEncoder)
			: this(list, elementEncoder, true)
		{
		}

		internal IBACnetEncoder<T> ElementEncoder
		{
			get
			{
				return this.encoder.ElementEncoder;
			}
		}

		/// <summary>
		/// Determines if this instance and the specified <see cref="object" /> are equal.
		/// </summary>
		/// <param name="obj">
		/// The <see cref="System.Object" /> to compare with this
		/// <see cref="BACnetEncodableList{T}" />.
		/// </param>
		/// <returns>
		/// <c>true</c> if the specified <see cref="System.Object" /> is equal to this
		/// <see cref="BACnetEncodableList{T}" />; otherwise, <c>false</c>.
		/// </returns>
		public override bool Equals(object obj)
		{
			return this.Equals(obj as BACnetEncodableList<T>);
		}

		#region IEquatable

		/// <summary>
		/// Determines if this instance and the specified
		/// <see cref="BACnetEncodableList{T}" /> are equal.
		/// </summary>
		/// <param name="other">
		/// The <see cref="BACnetEncodableList{T}" /> to compare with this
		/// <see cref="BACnetEncodableList{T}" />.
		/// </param>
		/// <returns>
		/// <c>true</c> if the specified <see cref="BACnetEncodableList{T}" /> is equal to this
		/// <see cref="BACnetEncodableList{T}" />; otherwise, <c>false</c>.
		/// </returns>
		public bool Equals(BACnetEncodableList<T> other)
		{
			// Equality is element-by-element in order. The element encoder is not compared, so
			// lists with different encoders but the same items are equal.
			return EnumerableHelper.Equals(this, other);
		}

		#endregion

		/// <summary>
		/// Returns a hash code for this instance.
		/// </summary>
		/// <returns>
		/// A hash code for this instance.
		/// </returns>
		public override int GetHashCode()
		{
			var result = 17;
			// Element order does not affect this hash, and a null element throws. Equal lists
			// still hash equally, because equal elements give equal hashes.
			this.ForEach(element => result += 23 * element.GetHashCode());
			return result;
		}

		/// <summary>
		/// Converts this instance into a string.
		/// </summary>
		/// <returns>
		/// A <see cref="System.String" /> that represents this instance.
		/// </returns>
		public override string ToString()
		{
			return EnumerableHelper.ToString(this);
		}

		#region Public Helper Methods

		/// <summary>Performs the specified action on each element of the <see cref="List{T}" />.</summary>
		/// <param name="action">
		/// The <see cref="Action{T}" /> delegate to perform on each element of the
		/// <see cref="List{T}" />.
		/// </param>
		public void ForEach(Action<T> action)
		{
			foreach (var item in this)
			{
				action(item);
			}
		}
		#endregion

		#region Encoder
		/// <summary>
		/// Create a new element of this type from the reader's buffer using the default encoder for
		/// the element type.
		/// </summary>
		/// <remarks>
		/// This function WILL change the buffer's position to after the decoded object.
		/// </remarks>
		public static BACnetEncodableList<T> Decode(BACnetReader reader)
		{
			return Decode(reader, BACnetEncoder.GetDefault<T>());
		}

		/// <summary>
		/// Create a new element of this type from the payload of bytes using the default encoder for
		/// the element type.
		/// </summary>
		public static BACnetEncodableList<T> Decode(byte[] payload)
		{
			return Decode(payload, BACnetEncoder.GetDefault<T>());
		}

		/// <summary>
		/// Create a new element of this type from the payload of bytes using the specified
		/// <paramref name="elementEncoder" />.
		/// </summary>
		/// <remarks>The elementEncoder must be able to decode the type of elements in the list.</remarks>
		public static BACnetEncodableList<T> Decode(byte[] payload, IBACnetEncoder<T> elementEncoder)
		{
			return Decode(new BACnetReader(payload), elementEncoder);
		}

		/// <summary>
		/// Create a new element of this type from the reader's buffer using the specified
		/// <paramref name="elementEncoder" />.
		/// </summary>
		/// <remarks>
		/// The elementEncoder must be able to decode the type of elements in the list.
		/// <br />This function WILL change the readers's Buffer position to after the decoded object.
		/// </remarks>
		/// <param name="reader"> The <see cref="BACnetReader" />.</param>
		/// <param name="elementEncoder">The element encoder.</param>
		/// <returns>A decoded list.</returns>
		public static BACnetEncodableList<T> Decode(BACnetReader reader, IBACnetEncoder<T> elementEncoder)
		{
			// A new Encoder is built for each call, and the resulting list keeps that element
			// encoder for later encoding.
			return new Encoder(elementEncoder).Decode(reader);
		}

		/// <summary>
		/// Encode the contents of this instance to a byte array.
		/// </summary>
		/// <returns>A byte array representing the instance.</returns>
		public byte[] Encode()
		{
			var writer = new BACnetWriter();
			this.Encode(writer);
			return writer.ToArray();
		}

		/// <summary>
		/// Encode the contents of this instance to the writer's underlying memory stream.
		/// </summary>
		/// <param name="writer">A <see cref="BACnetWriter" />.</param>
		public void Encode(BACnetWriter writer)
		{
			this.encoder.Encode(this, writer);
		}

		/// <summary>
		/// Gets the IBACnetEncoder that will encode this instance.
		/// </summary>
		/// <returns>The encoder that created this object.</returns>
		public IBACnetEncoder<BACnetEncodableList<T>> GetEncoder()
		{
			return this.encoder;
		}

		private sealed class Encoder : BACnetEncoder<BACnetEncodableList<T>>
		{
			private readonly IBACnetEncoder<T> elementEncoder;

			public IBACnetEncoder<T> ElementEncoder => this.elementEncoder;

			public Encoder(IBACnetEncoder<T> elementEncoder)
			{
				this.elementEncoder = elementEncoder;
			}

			public override void Encode(BACnetEncodableList<T> data, BACnetWriter writer)
			{
				// Elements are written back to back with no surrounding length or tag. The list's
				// extent is known only from the end of the stream or a closing tag.
				data.ForEach(element => this.elementEncoder.Encode(element, writer));
			}

			public override BACnetEncodableList<T> Decode(BACnetReader reader)
			{
				IList<T> elements = new List<T>();

				// Decoding stops at the end of the stream or before a closing tag, which stays
				// unread for the caller. An empty span yields an empty list.
				while (!reader.EndOfStream && !reader.PeekForClose())
				{
					elements.Add(this.elementEncoder.Decode(reader));
				}

				return new BACnetEncodableList<T>(elements, this.elementEncoder, false);
			}
		}
		#endregion Encoder
	}
}
