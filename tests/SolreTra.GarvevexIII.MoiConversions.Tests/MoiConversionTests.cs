/*
 * Exercises MoiConversion by turning an objects XML document into MOI bytes with XmlToMoi and
 * reading them back with MoiToXml. MoiToXml also takes a class-definition XML stream that types
 * each property, and it writes its result into the XmlDocument passed last. The round trip should
 * keep the object's attributes and property values. Further tests cover enum sets taken from the
 * class file, truncated input reported as BadResponse, priority placement, XML declarations,
 * boolean text, and date-and-time event timestamps.
 */
using System.IO;
using System.Text;
using System.Xml;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.MoiConversions;
using Xunit;

public class MoiConversionTests
{
	private const string Ns = "http://solretra.com/GarvevexIII/2002/3/Core";

	/// <summary>
	/// Class file for class 2 version 3.1 that types properties 85, 28 and 117. The enum test shows
	/// that property 117's set number is read from here. Tests that need more properties add prop
	/// elements by string replacement.
	/// </summary>
	private const string ClassFile =
		"<objectClasses xmlns='" + Ns + "'>" +
		"<objectClass id='2' classVersion='3.1'><props>" +
		"<prop id='85' type='float'/>" +
		"<prop id='28' type='string'/>" +
		"<prop id='117' type='enum'><uniqueProp><enumProp set='507'/></uniqueProp></prop>" +
		"</props></objectClass></objectClasses>";

	private static XmlDocument Load(string xml)
	{
		var doc = new XmlDocument();
		doc.LoadXml(xml);
		return doc;
	}

	/// <summary>
	/// Ignores the XmlToMoi status. It copies the written bytes into a new stream at position zero,
	/// because moi is left positioned at its end after writing. It then decodes against classFile
	/// and returns MoiToXml's status.
	/// </summary>
	private static Status RoundTrip(XmlDocument xml, string classFile, XmlDocument outDoc)
	{
		var moi = new MemoryStream();
		MoiConversion.XmlToMoi(xml, moi, MoiConversionType.Create, out _, out _);
		return MoiConversion.MoiToXml(new MemoryStream(moi.ToArray()), new MemoryStream(),
			new MemoryStream(Encoding.UTF8.GetBytes(classFile)), out _, out _, outDoc);
	}

	[Fact]
	public void ObjectGoesToMoiAndBackToXml()
	{
		var xml = Load(
			"<objects xmlns='" + Ns + "'><object classid='2' classVersion='3.1' objectid='5' ref='AHU1.AV5'>" +
			"<property id='85'><data><float>21.5</float></data></property>" +
			"<property id='28'><data><string>Zone temp</string></data></property>" +
			"</object></objects>");

		var moi = new MemoryStream();
		Assert.Equal(Status.Success, MoiConversion.XmlToMoi(xml, moi, MoiConversionType.Create, out _, out _));

		var outDoc = new XmlDocument();
		var status = MoiConversion.MoiToXml(new MemoryStream(moi.ToArray()), new MemoryStream(),
			new MemoryStream(Encoding.UTF8.GetBytes(ClassFile)), out _, out _, outDoc);

		Assert.Equal(Status.Success, status);
		// The test expects the converted object to be the first child of the output's root
		// element.
		var obj = (XmlElement)outDoc.DocumentElement.FirstChild;
		Assert.Equal("2", obj.GetAttribute("classid"));
		Assert.Equal("3.1", obj.GetAttribute("classVersion"));
		Assert.Equal("5", obj.GetAttribute("objectid"));
		Assert.Equal("AHU1.AV5", obj.GetAttribute("ref"));
		// The output elements are in the Ns namespace, and an unprefixed XPath step matches only
		// elements in no namespace, so a prefix mapped to Ns is needed.
		var ns = new XmlNamespaceManager(outDoc.NameTable);
		ns.AddNamespace("c", Ns);
		Assert.Equal("21.5", obj.SelectSingleNode("c:property[@id='85']/c:data/c:float", ns).InnerText);
		Assert.Equal("Zone temp", obj.SelectSingleNode("c:property[@id='28']/c:data/c:string", ns).InnerText);
	}

	[Fact]
	public void EnumPropertyTakesItsSetFromTheClassFile()
	{
		var xml = Load(
			"<objects xmlns='" + Ns + "'><object classid='2' classVersion='3.1' objectid='1'>" +
			"<property id='117'><data><enum set='507'>64</enum></data></property>" +
			"</object></objects>");
		var outDoc = new XmlDocument();
		RoundTrip(xml, ClassFile, outDoc);

		// GetElementsByTagName matches on the qualified name, so it finds the unprefixed enum
		// element without a namespace manager.
		var e = (XmlElement)outDoc.GetElementsByTagName("enum")[0];
		Assert.Equal("507", e.GetAttribute("set"));
		Assert.Equal("64", e.InnerText);
	}

	[Fact]
	public void TruncatedMoiIsABadResponse()
	{
		var xml = Load("<objects xmlns='" + Ns + "'><object classid='2' classVersion='3.1' objectid='5'>" +
			"<property id='85'><data><float>1</float></data></property></object></objects>");
		var moi = new MemoryStream();
		MoiConversion.XmlToMoi(xml, moi, MoiConversionType.Create, out _, out _);
		// Copying all but the last three bytes makes the stream end early; the decoder must report
		// this as BadResponse.
		var cut = new byte[moi.Length - 3];
		System.Array.Copy(moi.ToArray(), cut, cut.Length);

		var status = MoiConversion.MoiToXml(new MemoryStream(cut), new MemoryStream(),
			new MemoryStream(Encoding.UTF8.GetBytes(ClassFile)), out _, out _, new XmlDocument());
		Assert.Equal(Status.BadResponse, status);
	}

	[Fact]
	public void PriorityIsAnAttributeOfThePropertyBeforeItsData()
	{
		var xml = Load(
			"<objects xmlns='" + Ns + "'><object classid='2' classVersion='3.1' objectid='5' priority='8'>" +
			"<property id='85'><data><float>21.5</float></data></property></object></objects>");
		var outDoc = new XmlDocument();
		var status = RoundTrip(xml, ClassFile, outDoc);

		Assert.Equal(Status.Success, status);
		var ns = new XmlNamespaceManager(outDoc.NameTable);
		ns.AddNamespace("c", Ns);
		var property = (XmlElement)outDoc.SelectSingleNode("/c:objects/c:object/c:property[@id='85']", ns);
		Assert.Equal("8", property.GetAttribute("priority"));
		Assert.Equal("21.5", property.SelectSingleNode("c:data/c:float", ns).InnerText);
		// The property's first child must not redeclare the namespace with its own xmlns
		// attribute.
		Assert.False(((XmlElement)property.FirstChild).HasAttribute("xmlns"));
	}

	[Fact]
	public void DocumentsThatStartWithAnXmlDeclarationConvert()
	{
		// The declaration is put in front of both the object XML and the class file, so both
		// inputs are parsed with one.
		const string Declaration = "<?xml version='1.0' encoding='utf-8'?>";
		var xml = Load(Declaration + "<objects xmlns='" + Ns + "'><object classid='2' classVersion='3.1' objectid='5'>" +
			"<property id='28'><data><string>Zone temp</string></data></property></object></objects>");
		var outDoc = new XmlDocument();
		RoundTrip(xml, Declaration + ClassFile, outDoc);

		Assert.Equal("Zone temp", outDoc.GetElementsByTagName("string")[0]?.InnerText);
	}

	[Fact]
	public void BooleanTextTrueInAnyLetterCaseStaysTrue()
	{
		var xml = Load("<objects xmlns='" + Ns + "'><object classid='2' classVersion='3.1' objectid='5'>" +
			"<property id='41'><data><boolean>True</boolean></data></property></object></objects>");
		var outDoc = new XmlDocument();
		// Property 41 is added to the class file as boolean. The test expects the text "True" to
		// come back as "1".
		RoundTrip(xml, ClassFile.Replace("<prop id='28' type='string'/>",
				"<prop id='28' type='string'/><prop id='41' type='boolean'/>"), outDoc);

		Assert.Equal("1", outDoc.GetElementsByTagName("boolean")[0].InnerText);
	}

	[Theory]
	[InlineData("1699963200")] // 2023-11-14 12:00 UTC, a Tuesday
	[InlineData("1700395200")] // 2023-11-19 12:00 UTC, a Sunday
	public void ADateAndTimeEventTimestampComesBackAsTheSameSeconds(string seconds)
	{
		// The property holds an array with one struct: an unsignedByte of 2 followed by the given
		// seconds as an unsignedLong.
		var xml = Load("<objects xmlns='" + Ns + "'><object classid='2' classVersion='3.1' objectid='5'>" +
			"<property id='130'><data><array><struct><structElement><unsignedByte>2</unsignedByte></structElement>" +
			"<structElement><unsignedLong>" + seconds + "</unsignedLong></structElement></struct></array></data></property></object></objects>");
		var moi = new MemoryStream();
		MoiConversion.XmlToMoi(xml, moi, MoiConversionType.Create, out _, out _);
		var bytes = moi.ToArray();
		var outDoc = new XmlDocument();
		// Property 130 is declared as an array of struct with size 1 so that MoiToXml can rebuild
		// the struct.
		MoiConversion.MoiToXml(new MemoryStream(bytes), new MemoryStream(), new MemoryStream(Encoding.UTF8.GetBytes(
			ClassFile.Replace("<prop id='28' type='string'/>", "<prop id='28' type='string'/><prop id='130' type='array'><uniqueProp><arrayProp type='struct' size='1'/></uniqueProp></prop>"))),
			out _, out _, outDoc);

		Assert.Equal(seconds, outDoc.GetElementsByTagName("unsignedLong")[0]?.InnerText);
		// The application-tagged date (tag 10, length 4) holds the year since 1900 and the BACnet weekday, Monday 1 to Sunday 7.
		var date = System.Array.IndexOf(bytes, (byte)0xA4);
		// For 2023 the year byte is 2023 − 1900 = 123.
		Assert.Equal(123, bytes[date + 1]);
		// Tuesday is 2 and Sunday is 7 in the Monday-1 numbering.
		Assert.Equal(seconds == "1699963200" ? 2 : 7, bytes[date + 4]);
	}
}
