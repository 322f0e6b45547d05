using System.Collections.Generic;
using SolreTra.Garvevex;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.Item;
using SolreTra.Garvevex.Navigation;
using SolreTra.Garvevex.ObjectInterface;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using Xunit;

public class GarvevexIIITests
{
	[Fact]
	public void RequestRoundTripsThroughBACnetEncoding()
	{
		var request = new DeleteItemRequest("Navigation", 3, new ObjectIdentifier(8, 42), "Site:NAE1/AHU1");

		var back = DeleteItemRequest.Decode(request.Encode());

		Assert.Equal(request, back);
		Assert.Equal(new TreeIdentifier("Navigation", 3), back.TreeIdentifier);
	}

	[Fact]
	public void ReplyWithValuesAndErrorsRoundTrips()
	{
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
		var doc = new objects(1);
		doc[0] = new @object("Site:NAE1/AHU1", new List<property>
		{
			property.FromSingle(ClassAttr.FFDevice, 21.5f),
			property.FromString(ClassAttr.Name, "Supply fan"),
		});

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
		Assert.True(SolreTra.Garvevex.FullyQualifiedReference.TryParse("ZB:ZB/Zigbee DL.DownloadManager", out fqr));
		Assert.Equal("ZB", fqr.SiteServerHostName);
		Assert.Equal("DownloadManager", fqr.LastItemFragment);
		Assert.Equal("ZB:ZB/Zigbee DL.DownloadManager", fqr.ToString());
		Assert.False(SolreTra.Garvevex.FullyQualifiedReference.TryParse("Zigbee DL.DownloadManager", out fqr));
	}
}
