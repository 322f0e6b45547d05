/*
 * Round-trip tests for the BACnet writer and reader: each test writes values with the AP or CS
 * methods, builds a reader over writer.ToArray() and reads them back in the same order and with
 * the same context tags, so a change to the encoding on one side must be matched on the other.
 */
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;
using Xunit;

public class BACnetEncodingTests
{
	[Fact]
	public void ValuesRoundTripThroughWriterAndReader()
	{
		var writer = new BACnetWriter();
		writer.WriteUnsignedAP(70000u);
		writer.WriteStringAP("AHU-1");
		writer.WriteObjectIdentifierCS(new ObjectIdentifier(8, 1234), 1);
		writer.WriteRealCS(21.5f, 2);

		var reader = new BACnetReader(writer.ToArray());
		Assert.Equal(70000u, reader.ReadUnsignedAP());
		Assert.Equal("AHU-1", reader.ReadStringAP());
		Assert.Equal(new ObjectIdentifier(8, 1234), reader.ReadObjectIdentifierCS(1));
		Assert.Equal(21.5f, reader.ReadRealCS(2));
		Assert.True(reader.EndOfStream);
	}

	[Fact]
	public void ListRoundTripsInsideContextTagAndKeepsItsEncoder()
	{
		var list = new BACnetEncodableList<uint>(new List<uint> { 1, 300, 70000 });
		var writer = new BACnetWriter();
		// The unsigned value written after the list proves the reader stops at the end of context
		// tag 3 instead of consuming it.
		writer.WriteListCS(3, list);
		writer.WriteUnsignedAP(9u);

		var reader = new BACnetReader(writer.ToArray());
		var back = reader.ReadListCS<uint>(3);
		Assert.Equal(list, back);
		Assert.Equal(9u, reader.ReadUnsignedAP());
		Assert.Equal(list.Encode(), back.Encode());
	}

	[Fact]
	public void EmptyListEncodesToNothing()
	{
		Assert.Empty(new BACnetEncodableList<uint>().Encode());
	}

	[Fact]
	public void ReadingWrongContextTagThrows()
	{
		var writer = new BACnetWriter();
		writer.WriteUnsignedCS(5u, 1);
		Assert.ThrowsAny<System.Exception>(() => new BACnetReader(writer.ToArray()).ReadUnsignedCS(2));
	}

	[Fact]
	public void EnumeratedAboveTwoOctetsRoundTrips()
	{
		var writer = new BACnetWriter();
		// 70000 needs three octets, more than the two that any value up to 65535 fits in.
		writer.WriteEnumAP(70000u);

		Assert.Equal(70000u, new BACnetReader(writer.ToArray()).ReadEnumAP());
	}
}
