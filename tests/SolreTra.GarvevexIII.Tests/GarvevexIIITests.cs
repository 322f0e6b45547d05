/*
 * Tests GarvevexIII messages and data types by encoding and decoding them, mostly through
 * Encode/Decode pairs over BACnet readers and writers. Results are compared with the originals by
 * equality, hashing, or re-encoded bytes. Other tests cover XML serialization of objects
 * documents, parsing of fully qualified references, binary Save/Restore, display-data defaults,
 * mapping log levels to log4net, and cloning and ordering of audit and event view list items. Each
 * test builds its own values, except the log4net test, which configures the repository of the
 * logging assembly.
 */
using System;
using System.Collections.Generic;
using System.IO;
using SolreTra.Garvevex;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.Item;
using SolreTra.Garvevex.Logging;
using SolreTra.Garvevex.Navigation;
using SolreTra.Garvevex.NotificationAndCollection.AuditTrails.RepositoryView;
using SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView;
using SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView;
using SolreTra.Garvevex.ObjectInterface;
using SolreTra.Garvevex.TrendLog;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.EventManagement;
using SolreTra.GarvevexIII.EventManagement.Collections;
using Xunit;

public class GarvevexIIITests
{
	[Fact]
	public void RequestRoundTripsThroughBACnetEncoding()
	{
		// The tree identifier is made from the name "Navigation" and the number 3. After decoding,
		// both the whole request and that identifier must compare equal.
		var request = new DeleteItemRequest("Navigation", 3, new ObjectIdentifier(8, 42), "Site:NAE1/AHU1");

		var back = DeleteItemRequest.Decode(request.Encode());

		Assert.Equal(request, back);
		Assert.Equal(new TreeIdentifier("Navigation", 3), back.TreeIdentifier);
	}

	[Fact]
	public void ReplyWithValuesAndErrorsRoundTrips()
	{
		// Mixes a real value, an error entry and an object with no attributes, so decoding must
		// keep the error status and the empty list as well as the value.
		var reply = new ReadAttributesReply(new List<Attributes>
		{
			new Attributes("Site:NAE1/AHU1.SAT", new[]
			{
				new AttributeValue(ClassAttr.PRESCALE, BACnetValue.FromSingle(21.5f)),
				AttributeValue.FromErrorData(ClassAttr.SCALE, Status.ErrorConnectingToDevice),
			}),
			new Attributes("Site:NAE1/AHU2", new AttributeValue[0]),
		});

		var back = ReadAttributesReply.Decode(reply.Encode());

		Assert.Equal(reply, back);
		Assert.Equal("Site:NAE1/AHU1.SAT", back.Attrs[0].ReferenceString);
	}

	[Fact]
	public void ObjectsDocumentSerializesAndReadsBack()
	{
		// The objects document is created with one slot, and the object is placed in it by index.
		var doc = new objects(1);
		doc[0] = new @object("Site:NAE1/AHU1", new List<property>
		{
			property.FromSingle(ClassAttr.FFDevice, 21.5f),
			property.FromString(ClassAttr.Name, "Supply fan"),
		});

		// After the XML round trip, the float property compares equal to 21.5f and the string
		// property reports Status.Ok.
		var back = XmlCereal.Deserialize<objects>(XmlCereal.SerializeToString(doc));

		var obj = back[0];
		Assert.Equal("Site:NAE1/AHU1", obj.Reference);
		Assert.Equal(21.5f, obj.FindProperty((ushort)ClassAttr.FFDevice).Data.Value);
		Assert.Equal("Supply fan", obj.FindProperty((ushort)ClassAttr.Name).Data.Value);
		Assert.Equal(Status.Ok, obj.FindProperty((ushort)ClassAttr.Name).Status);
	}

	[Fact]
	public void FullyQualifiedReferenceSplitsSiteDeviceAndItem()
	{
		SolreTra.Garvevex.FullyQualifiedReference fqr;
		// "ZB:ZB/Zigbee DL.DownloadManager" parses with host "ZB" and last fragment
		// "DownloadManager", the text after the final dot. It formats back to the same string. The
		// same text without the "ZB:ZB/" part fails to parse.
		Assert.True(SolreTra.Garvevex.FullyQualifiedReference.TryParse("ZB:ZB/Zigbee DL.DownloadManager", out fqr));
		Assert.Equal("ZB", fqr.SiteServerHostName);
		Assert.Equal("DownloadManager", fqr.LastItemFragment);
		Assert.Equal("ZB:ZB/Zigbee DL.DownloadManager", fqr.ToString());
		Assert.False(SolreTra.Garvevex.FullyQualifiedReference.TryParse("Zigbee DL.DownloadManager", out fqr));
	}

	[Fact]
	public void TrendLogFailureRecordRoundTrips()
	{
		// A record with no value and only the number 5. The test checks equality and also that
		// re-encoding gives identical bytes.
		var record = new TLMReplyLogDataObject(null, null, 5u);

		var back = TLMReplyLogDataObject.Decode(record.Encode());

		Assert.Null(back.Value);
		Assert.Equal(record, back);
		Assert.Equal(record.Encode(), back.Encode());
	}

	[Fact]
	public void DisplayDataWithoutFlagsEncodesTheDefaults()
	{
		// Five flags with only the first set. The time and date display data get no flags of their
		// own, so decoding falls back to defaults: seconds and year shown, hundredths hidden,
		// no-year not allowed.
		var props = new BitString(true, false, false, false, false);
		var time = new TimeDisplayData(props, "Start", AttributeCategory.Default, null);
		// The cast picks the BitString overload of the constructor for the null flags argument.
		var date = new DateDisplayData(props, "Day", AttributeCategory.Default, (BitString)null);

		var timeBack = DisplayData.FromBACnetValue(time.ToBACnetValue()).ToTimeDisplayData();
		var dateBack = DisplayData.FromBACnetValue(date.ToBACnetValue()).ToDateDisplayData();

		Assert.True(timeBack.DisplaySecond);
		Assert.False(timeBack.DisplayHundredths);
		Assert.True(dateBack.DisplayYear);
		Assert.False(dateBack.AllowNoYear);
	}

	[Fact]
	public void AuditItemComparesWithItsShallowClone()
	{
		var audit = new AuditMsg { AuditId = 7, CreationTimestamp = new TimeStamp(new DateTime(2024, 5, 1, 10, 0, 0, DateTimeKind.Utc)) };
		var item = new AuditViewListItem("A7", AnnotationCountEnum.NoAnnotations, StateEnum.Unknown, ResultEnum.Ok, UIItemStateEnum.Add, audit);
		// Clone(true) gives a shallow copy that must compare as zero against the original. Sorting
		// the two equal items must keep both.
		var clone = (AuditViewListItem)item.Clone(true);

		var items = new List<ViewListItem> { item, clone };
		items.Sort();

		Assert.Equal(0, item.CompareTo(clone));
		Assert.Equal(2, items.Count);
	}

	[Fact]
	public void DecodedItemsReplyIsFoundInAHashSet()
	{
		var item = new SolreTra.Garvevex.Navigation.Item(new ItemIdentifier("Site:NAE1/AHU1"), "AHU1",
			ClassId.BacnetDevice, ClassId.BacnetDevice, new ObjectIdentifier(8, 42), new ObjectIdentifier(8, 1),
			ClassCategory.CC_STANDARD_OBJECT, ObjectCategory.Hvac, 1, 0, false, false, 3,
			new[] { new AttributeIdValuePair(ClassAttr.Name, BACnetValue.FromString("Supply fan")) });
		// One entry is the item and the other is an error for a second reference, so decoding must
		// rebuild both kinds of DataOrError.
		var reply = new ItemsReply(new[]
		{
			new DataOrError<SolreTra.Garvevex.Navigation.Item, ReferenceError>(item),
			new DataOrError<SolreTra.Garvevex.Navigation.Item, ReferenceError>(new ReferenceError("Site:NAE1/AHU2", Status.ErrorConnectingToDevice)),
		});

		var back = ItemsReply.Decode(reply.Encode());

		Assert.Equal(reply, back);
		// HashSet lookup needs the decoded reply to give the same hash code as the original as
		// well as compare equal to it.
		Assert.Contains(back, new HashSet<ItemsReply> { reply });
	}

	[Fact]
	public void TrendLogRequestSendsItsOwnUserRoleAndAudit()
	{
		// The user id, role 2 and audit false given here must come back from decoding unchanged.
		var request = new TLMRequestMessage("operator", 2, false, null, "Site:NAE1/Trend1",
			new BACnetDate(new DateTime(2024, 5, 1)), new BACnetTime(10, 0, 0, 0), null, null);

		var back = TLMRequestMessage.Decode(request.Encode());

		Assert.Equal("operator", back.UserId);
		Assert.Equal(2, back.Role);
		Assert.False(back.Audit);
		Assert.Equal(request, back);
	}

	[Fact]
	public void DecodedDataSavesItsNumberAndKeepsAUniquePropWithoutValue()
	{
		var writer = new BACnetWriter();
		// The unsigned number "7" is BACnet-decoded, saved with a BinaryWriter and restored into a
		// new data object, and it must still read "7".
		new data("7", ParmDataType.unsignedLong).Encode(writer);
		var number = data.Decode(new BACnetReader(writer.ToArray()));
		var stream = new MemoryStream();
		number.Save(new BinaryWriter(stream));
		// The stream must be rewound before Restore, because Save leaves it at its end.
		stream.Position = 0;
		var restored = new data();
		restored.Restore(new BinaryReader(stream));
		Assert.Equal("7", restored.Value);

		writer = new BACnetWriter();
		// A data element with no value but with a uniqueProp category. Decoding must keep the none
		// type and the category "5".
		new data(null, ParmDataType.none, new uniqueProp { category = "5" }).Encode(writer);
		var categoryOnly = data.Decode(new BACnetReader(writer.ToArray()));
		Assert.Equal(ParmDataType.none, categoryOnly.ValueElementName);
		Assert.Equal("5", categoryOnly.uniqueProp.category);
	}

	[Fact]
	public void EmptyArrayEnumeratesNothing()
	{
		var count = 0;
		// An array built from an empty object array must enumerate nothing rather than fail.
		foreach (var value in new array(new object[0], ParmDataType.@string))
			count++;

		Assert.Equal(0, count);
	}

	[Fact]
	public void AuditDataKeepsTheUnitItDecodes()
	{
		var writer = new BACnetWriter();
		// Hand-built input: enum 62 wrapped in two context-0 tags, then a real of 21.5 in context
		// tag 1. DecodeData must put the enum into the numeric uniqueProp's unit and the real into
		// the value.
		writer.WriteOpenCS(0);
		writer.WriteOpenCS(0);
		writer.WriteEnumCS((ushort)62, 1);
		writer.WriteCloseCS(0);
		writer.WriteCloseCS(0);
		writer.WriteOpenCS(1);
		writer.WriteRealCS(21.5f, 4);
		writer.WriteCloseCS(1);

		var decoded = new AuditMsg().DecodeData(new BACnetReader(writer.ToArray()));

		var numeric = (uniquePropNumericProp)decoded.d.uniqueProp.Item;
		Assert.Equal("62", numeric.unit.value);
		Assert.Equal(21.5f, decoded.d.Value);
	}

	[Fact]
	public void SavedTimesKeepTheirFractionOfASecond()
	{
		// 250 milliseconds checks that the fraction of a second survives Save and Restore.
		var time = new DateTime(2024, 5, 1, 10, 0, 0, 250, DateTimeKind.Utc);
		var stream = new MemoryStream();
		TimeStamp.Save(new TimeStamp(time), new BinaryWriter(stream));
		// Both values are written to one stream and then read back in the same order with one
		// reader.
		new EventRepositoryIndexItem("E1", 3, time, false, new EnumWrapper(576, 0), "Site:NAE1/AHU1", false).Save(new BinaryWriter(stream));
		stream.Position = 0;
		var reader = new BinaryReader(stream);

		Assert.Equal(time, TimeStamp.Restore(reader).UtcDateTime);
		var item = new EventRepositoryIndexItem();
		item.Restore(reader);
		Assert.Equal(time, item.DetectionDateTime);
	}

	[Fact]
	public void DisplayDataWithoutStatusReadsTheDefaultStatus()
	{
		// With no status given, AttributeStatus reads as 0.
		var union = new DisplayDataUnion(DataType.Float, new BitString(true, false, false, false, false), "Temp", null, null, null, null);

		Assert.Equal((ObjectStatus)0, union.AttributeStatus);
	}

	[Fact]
	public void CatastrophicMessagesReachLog4Net()
	{
		// The MemoryAppender captures events so the test can check that Catastrophic is written at
		// log4net's Fatal level.
		var appender = new log4net.Appender.MemoryAppender();
		log4net.Config.BasicConfigurator.Configure(log4net.LogManager.GetRepository(typeof(LinuxLogging).Assembly), appender);
		var log = new LinuxLogging();

		log.Write(Level.Catastrophic, "disk lost");

		Assert.True(log.IsEnabled(Level.Catastrophic));
		Assert.Contains(appender.GetEvents(), e => e.RenderedMessage == "disk lost" && e.Level == log4net.Core.Level.Fatal);
	}

	[Fact]
	public void ClonedEventKeepsItsData()
	{
		var fmsEvent = new FmsEvent { ProviderName = "Gateway", ProviderVersion = "2.1", LanguageId = "en", PlatformId = "Site",
			ReceptionTimestamp = new TimeStamp(new DateTime(2024, 5, 1, 10, 0, 0, DateTimeKind.Utc)), EventType = new EnumWrapper(576, 3),
			EventCategory = new EnumWrapper(577, 4), RawEvent = "raw", OccurrenceCount = 2 };

		// The clone must encode to the same bytes as the original and keep its occurrence count of
		// 2.
		var clone = fmsEvent.Clone();

		var writer = new BACnetWriter();
		fmsEvent.Encode(writer);
		var cloneWriter = new BACnetWriter();
		clone.Encode(cloneWriter);
		Assert.Equal(writer.ToArray(), cloneWriter.ToArray());
		Assert.Equal(2, clone.OccurrenceCount);
	}

	[Fact]
	public void EventItemClonesCopyOrShareItsEvent()
	{
		var fmsEvent = new FmsEvent { AcknowledgeRequired = true };
		var item = new EventViewListItem("E1", AnnotationCountEnum.NoAnnotations, StateEnum.Discarded, ResultEnum.Ok, UIItemStateEnum.Add, fmsEvent);

		// Clone(false) copies the event, so the copy still has AcknowledgeRequired set.
		// Clone(true) shares the same event instance.
		var deep = (EventViewListItem)item.Clone(false);
		var shallow = (EventViewListItem)item.Clone(true);

		Assert.NotSame(fmsEvent, deep.Event);
		Assert.True(deep.Event.AcknowledgeRequired);
		Assert.Same(fmsEvent, shallow.Event);
		// With state Discarded and AcknowledgeRequired set, the shallow clone reports Acknowledged
		// as its previous state.
		Assert.Equal(StateEnum.Acknowledged, shallow.GetPreviousState());
	}
}
