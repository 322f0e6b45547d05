/*
 * Checks client-side helpers in isolation: each test builds its input directly, calls one helper
 * or proxy, and asserts on the XML, bytes or exception it produces. The only network use is a
 * loopback HttpListener that captures a single SOAP request and answers with an empty response, so
 * the asynchronous proxy call can complete. Connection-manager state set for that call is cleared
 * in a finally block, so it does not leak into other tests.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.WebReferences;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebReferences;
using Xunit;

public class WebServicesTests
{
	[Fact]
	public void SecureLoginSendsClearCredentialsAndLegacyLoginEncryptsThem()
	{
		// Given a string that isn't key XML, the helper returns the clear Credentials element,
		// whose UserName child is in that element's own namespace.
		XmlNode clear = SecurityUtils.ConstructSiteLogInXmlHeader("Do not need", "admin", "pw");
		Assert.Equal("Credentials", clear.LocalName);
		Assert.Equal("admin", clear["UserName", clear.NamespaceURI].InnerText);

		string publicKey;
		// A fresh 1024-bit key is made for each run. Only its public XML goes to the helper, and
		// the password is passed through HashString first.
		using (var rsa = new RSACryptoServiceProvider(1024))
		{
			publicKey = rsa.ToXmlString(false);
			XmlNode encrypted = SecurityUtils.ConstructSiteLogInXmlHeader(publicKey, "admin", SecurityUtils.HashString("pw"));
			Assert.Equal("EncryptedData", encrypted.LocalName);
			Assert.Equal("IntraSite", ((XmlElement)encrypted).GetAttribute("ID"));
			// The user name must not appear anywhere in the encrypted element's XML.
			Assert.DoesNotContain("admin", encrypted.OuterXml);
		}
	}

	[Fact]
	public void ElementMarkersFrameTheHeaderOfASoapMessage()
	{
		string message = "<soap:Envelope xmlns:soap='s'><soap:Header><a/></soap:Header><soap:Body/></soap:Envelope>";
		// m holds four positions: the start of the opening tag, the first and last characters
		// inside it, and the last character of the closing tag, as the two substrings show. A
		// missing element gives -1 at index 0.
		int[] m = StringUtils.GetXmlElementMarkerPositions(ref message, "Header");

		Assert.Equal("<a/>", message.Substring(m[1], m[2] - m[1] + 1));
		Assert.Equal("<soap:Header><a/></soap:Header>", message.Substring(m[0], m[3] - m[0] + 1));
		Assert.Equal(-1, StringUtils.GetXmlElementMarkerPositions(ref message, "Missing")[0]);
	}

	[Fact]
	public void AsyncResultRethrowsTheFailureOfTheCall()
	{
		// There is no callback or state object. Completing with an exception stores it, so
		// EndInvoke rethrows that same instance, and a second completion throws
		// InvalidOperationException.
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
		// Encode and Decode get the same second argument, 3. With no user permissions set, the
		// decoded UserSecurityRecord stays null.
		new SecurityRecord { OwnerId = 7, OwnerType = "user", OwnerName = "operator" }.Encode(writer, 3);

		var back = new SecurityRecord();
		back.Decode(new BACnetReader(writer.ToArray()), 3);
		Assert.Equal(7, back.OwnerId);
		Assert.Equal("operator", back.OwnerName);
		Assert.Null(back.UserSecurityRecord);
	}

	[Fact]
	public void DownloadStartedAsynchronouslySendsTheReferenceAndTransferDataOfTheOperation()
	{
		var free = new TcpListener(IPAddress.Loopback, 0);
		free.Start();
		int port = ((IPEndPoint)free.LocalEndpoint).Port;
		free.Stop();
		var listener = new HttpListener();
		listener.Prefixes.Add("http://localhost:" + port + "/");
		listener.Start();
		try
		{
			// Sets plain http for localhost on this port so the proxy does not use its default
			// scheme; the finally block clears the host's cached entry.
			GarvevexClientConnectionManager.Instance.SetSchemeForHost("localhost", port, "http");
			var service = new DownloadService { Url = "http://localhost:" + port + "/GarvevexIII/WS/DownloadService.asmx" };
			var call = service.BeginInitiateDownload("SITE:NAE1", "transfer data", null, null);

			var pending = listener.BeginGetContext(null, null);
			// The request is taken only after Begin has been called; the 30-second wait fails the
			// test instead of hanging if no request arrives.
			Assert.True(pending.AsyncWaitHandle.WaitOne(30000));
			var context = listener.EndGetContext(pending);
			var request = new XmlDocument();
			request.Load(context.Request.InputStream);
			// An empty InitiateDownloadResponse in the service's namespace is enough for
			// EndInitiateDownload to complete without a fault.
			var answer = Encoding.UTF8.GetBytes("<soap:Envelope xmlns:soap='http://schemas.xmlsoap.org/soap/envelope/'><soap:Body><InitiateDownloadResponse xmlns='http://solretra.com/GarvevexIII/WebServices/DownloadService/'/></soap:Body></soap:Envelope>");
			context.Response.ContentType = "text/xml; charset=utf-8";
			context.Response.OutputStream.Write(answer, 0, answer.Length);
			context.Response.Close();
			service.EndInitiateDownload(call);

			var operation = request.GetElementsByTagName("InitiateDownload")[0];
			// The operation's children must be exactly reference, then transferData, in that
			// order.
			Assert.Equal(new[] { "reference", "transferData" }, operation.ChildNodes.Cast<XmlNode>().Select(n => n.LocalName));
			Assert.Equal("transfer data", operation["transferData"].InnerText);
		}
		finally
		{
			GarvevexClientConnectionManager.Instance.InvalidateCacheForHost("localhost");
			listener.Close();
		}
	}
}
