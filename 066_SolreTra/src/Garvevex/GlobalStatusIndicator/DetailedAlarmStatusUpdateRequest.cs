using SolreTra.Garvevex.BACnet;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
	/// <summary>
	/// Contains how the unacknowledged alarms have changed
	/// </summary>
	public class DetailedAlarmStatusUpdateRequest : IBACnetEncodable<DetailedAlarmStatusUpdateRequest>, IEquatable<DetailedAlarmStatusUpdateRequest>
	{
		/// <summary>
		/// Context tag number that brackets the update list on the wire; Decode and Encode must use
		/// the same value or a round trip fails.
		/// </summary>
		private const byte TagDetailedUpdates = 0;
		private readonly BACnetEncodableList<DetailedUpdate> detailedUpdates;

		/// <summary>
		/// A list containing how the unacknowledged alarms have changed
		/// </summary>
		public BACnetEncodableList<DetailedUpdate> DetailedUpdates => detailedUpdates;

		/// <summary>
		/// Constructs new <see cref="DetailedAlarmStatusUpdateRequest"/>
		/// </summary>
		/// <param name="detailedUpdates">A list containing how the unacknowledged alarms have changed</param>
		public DetailedAlarmStatusUpdateRequest(IList<DetailedUpdate> detailedUpdates)
		{
			if (null == detailedUpdates)
			{
				throw new ArgumentNullException(nameof(detailedUpdates));
			}

			// The caller's list is wrapped, so equality, hashing and encoding all go through
			// BACnetEncodableList rather than the list passed in.
			this.detailedUpdates = new BACnetEncodableList<DetailedUpdate>(detailedUpdates);
		}

		/// <inheritdoc cref="object.Equals(object)"/>
		public override bool Equals(object obj)
		{
			// A null or non-matching type makes the cast yield null, which the typed Equals
			// rejects, so false is returned rather than an exception.
			return null != obj && Equals(obj as DetailedAlarmStatusUpdateRequest);
		}

		/// <inheritdoc cref="object.GetHashCode"/>
		public override int GetHashCode()
		{
			// Hash comes only from the wrapped list, matching Equals, which compares only that
			// list.
			return detailedUpdates.GetHashCode();
		}

		/// <inheritdoc cref="IEquatable{DetailedAlarmStatusUpdateRequest}.Equals(DetailedAlarmStatusUpdateRequest)"/>
		public bool Equals(DetailedAlarmStatusUpdateRequest other)
		{
			return null != other && DetailedUpdates.Equals(other.DetailedUpdates);
		}

		/// <summary>
		/// Decodes a <see cref="DetailedAlarmStatusUpdateRequest"/> from the byte array
		/// </summary>
		/// <param name="payload">The byte array to decode</param>
		/// <returns>A new <see cref="DetailedAlarmStatusUpdateRequest"/> decoded from the byte array</returns>
		public static DetailedAlarmStatusUpdateRequest Decode(byte[] payload)
		{
			var reader = new BACnetReader(payload);
			return Decode(reader);
		}

		/// <summary>
		/// Decodes a <see cref="DetailedAlarmStatusUpdateRequest"/> using the <see cref="BACnetReader"/> provided
		/// </summary>
		/// <param name="reader"><see cref="BACnetReader"/> used to decode the <see cref="DetailedAlarmStatusUpdateRequest"/></param>
		/// <returns>A new <see cref="DetailedAlarmStatusUpdateRequest"/> decoded from the <see cref="BACnetReader"/></returns>
		public static DetailedAlarmStatusUpdateRequest Decode(BACnetReader reader)
		{
			// The list must sit inside opening and closing context tag 0; the reader is expected
			// to reject any other tag.
			reader.ReadOpenTag(TagDetailedUpdates);
			var detailedUpdates = BACnetEncodableList<DetailedUpdate>.Decode(reader);
			reader.ReadCloseTag(TagDetailedUpdates);

			return new DetailedAlarmStatusUpdateRequest(detailedUpdates);
		}

		/// <summary>
		/// Encodes this <see cref="DetailedAlarmStatusUpdateRequest"/>
		/// </summary>
		/// <returns>A new byte array with this <see cref="DetailedAlarmStatusUpdateRequest"/> encoded</returns>
		public byte[] Encode()
		{
			var encoder = new BACnetWriter();
			Encode(encoder);
			return encoder.ToArray();
		}

		/// <summary>
		/// Encodes this <see cref="DetailedAlarmStatusUpdateRequest"/> using the <see cref="BACnetWriter"/> provided
		/// </summary>
		/// <param name="writer"><see cref="BACnetWriter"/> used to encode this <see cref="DetailedAlarmStatusUpdateRequest"/></param>
		public void Encode(BACnetWriter writer)
		{
			// Writes the same tag 0 bracket that Decode expects, so the list's own encoding is
			// nested inside it.
			writer.WriteOpenCS(TagDetailedUpdates);
			DetailedUpdates.Encode(writer);
			writer.WriteCloseCS(TagDetailedUpdates);
		}

		/// <inheritdoc cref="IBACnetEncodable{T}.GetEncoder"/>
		public IBACnetEncoder<DetailedAlarmStatusUpdateRequest> GetEncoder()
		{
			return new Encoder();
		}

		/// <summary>
		/// Forwards to the instance and static methods so generic code can encode and decode
		/// through IBACnetEncoder.
		/// </summary>
		private sealed class Encoder : IBACnetEncoder<DetailedAlarmStatusUpdateRequest>
		{
			public byte[] Encode(DetailedAlarmStatusUpdateRequest data)
			{
				return data.Encode();
			}

			public void Encode(DetailedAlarmStatusUpdateRequest data, BACnetWriter writer)
			{
				data.Encode(writer);
			}

			public DetailedAlarmStatusUpdateRequest Decode(byte[] payload)
			{
				return DetailedAlarmStatusUpdateRequest.Decode(payload);
			}

			public DetailedAlarmStatusUpdateRequest Decode(BACnetReader reader)
			{
				return DetailedAlarmStatusUpdateRequest.Decode(reader);
			}
		}
	}
}
