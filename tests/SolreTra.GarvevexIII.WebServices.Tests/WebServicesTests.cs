using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.WebReferences;
using SolreTra.GarvevexIII.Security;
using Xunit;

public class WebServicesTests
{
	[Fact]
	public void SecureLoginSendsClearCredentialsAndLegacyLoginEncryptsThem()
	{
		XmlNode clear = SecurityUtils.ConstructSiteLogInXmlHeader("Do not need", "admin", "pw");
		Assert.Equal("Credentials", clear.LocalName);
		Assert.Equal("admin", clear["UserName", clear.NamespaceURI].InnerText);

		string publicKey;
		using (var rsa = new RSACryptoServiceProvider(1024))
		{
			publicKey = rsa.ToXmlString(false);
			XmlNode encrypted = SecurityUtils.ConstructSiteLogInXmlHeader(publicKey, "admin", SecurityUtils.HashString("pw"));
			Assert.Equal("EncryptedData", encrypted.LocalName);
			Assert.Equal("IntraSite", ((XmlElement)encrypted).GetAttribute("ID"));
			Assert.DoesNotContain("admin", encrypted.OuterXml);
		}
	}

	[Fact]
	public void ElementMarkersFrameTheHeaderOfASoapMessage()
	{
		string message = "<soap:Envelope xmlns:soap='s'><soap:Header><a/></soap:Header><soap:Body/></soap:Envelope>";
		int[] m = StringUtils.GetXmlElementMarkerPositions(ref message, "Header");

		Assert.Equal("<a/>", message.Substring(m[1], m[2] - m[1] + 1));
		Assert.Equal("<soap:Header><a/></soap:Header>", message.Substring(m[0], m[3] - m[0] + 1));
		Assert.Equal(-1, StringUtils.GetXmlElementMarkerPositions(ref message, "Missing")[0]);
	}

	[Fact]
	public void AsyncResultRethrowsTheFailureOfTheCall()
	{
		var result = new AsyncResult<object[]>(null, null);
		var failure = new IOException("refused");
		result.SetAsCompleted(failure, false);

		Assert.True(result.IsCompleted);
		Assert.Same(failure, Assert.Throws<IOException>(() => result.EndInvoke()));
		Assert.Throws<InvalidOperationException>(() => result.SetAsCompleted(new object[0], false));
	}

	[Fact]
	public void SecurityRecordWithoutPermissionsIsEncodedAndDecodedBack()
	{
		var writer = new BACnetWriter();
		new SecurityRecord { OwnerId = 7, OwnerType = "user", OwnerName = "operator" }.Encode(writer, 3);

		var back = new SecurityRecord();
		back.Decode(new BACnetReader(writer.ToArray()), 3);
		Assert.Equal(7, back.OwnerId);
		Assert.Equal("operator", back.OwnerName);
		Assert.Null(back.UserSecurityRecord);
	}
}
