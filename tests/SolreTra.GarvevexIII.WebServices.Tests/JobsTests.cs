using System;
using System.Linq;
using System.Web.Services.Protocols;
using System.Xml;
using SolreTra.Garvevex.Security;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using Xunit;

/// <summary>The jobs of 067 against the controller stand-in, called as 046 (FCAccess_Remote) calls them.</summary>
[Collection("stand-in")]
public class JobsTests
{
	readonly Client client;

	/// <summary>
	/// Only a remoting proxy is held here; the Client runs in the clients' domain, so its web
	/// proxies read that domain's port settings.
	/// </summary>
	public JobsTests(StandIn standIn) { client = standIn.Client<Client>(); }

	[Fact]
	public void LoginThenPropertiesAreWrittenAndReadBack()
	{
		Assert.Equal(new[] { "NAE1", "Written by 067" }, client.WriteAndReadDescription("Written by 067"));
	}

	[Fact]
	public void RefusedLoginRaisesTheFaultCallersCatch()
	{
		Assert.Equal("invalid credentials", client.RefusedLogin(), ignoreCase: true);
	}

	[Fact]
	public void FileIsTransferredThroughTheDeviceService()
	{
		var content = new byte[40000];
		new Random(7).NextBytes(content);
		Assert.Equal(content, client.SendAndFetch(content));
	}

	/// <summary>Runs in the clients' domain.</summary>
	public class Client : MarshalByRefObject
	{
		static SecureMonitoringAndCommanding LoggedIn(string password)
		{
			var mc = new SecureMonitoringAndCommanding();
			mc.Hostname = "127.0.0.1";
			mc.Scheme = LoginScheme.HTTPS;
			mc.Login("operator", password);
			return mc;
		}

		public string[] WriteAndReadDescription(string description)
		{
			var mc = LoggedIn("Stand-in#1");
			var write = new XmlDocument();
			write.LoadXml("<objects xmlns='http://solretra.com/GarvevexIII/2002/3/Core'><object ref='SITE:NAE1'><property id='28'><data><string/></data></property></object></objects>");
			// The description is set through InnerText rather than spliced into the XML string, so
			// markup characters in it are escaped.
			write.GetElementsByTagName("string")[0].InnerText = description;
			// A nonzero status means the write was not accepted; null then fails the test's array
			// comparison.
			if (mc.WritePropertyMultiple("SITE:NAE1", write.DocumentElement).StatusCode != 0)
				return null;
			// Properties 77 and 28 of the one object are read; the test expects the name NAE1,
			// then the written description, taken from every string element under the single item.
			var read = mc.ReadPropertyMultiple("SITE:NAE1", new ReadPropertyInput(new[] { new ReadPropertyInfo("SITE:NAE1", new ushort[] { 77, 28 }) }));
			return read.items.Single().SelectNodes(".//*[local-name()='string']").Cast<XmlNode>().Select(n => n.InnerText).ToArray();
		}

		/// <summary>Writes a file to the supervisor in pieces, then reads it back piece by piece.</summary>
		public byte[] SendAndFetch(byte[] content)
		{
			var files = new SecureFileTransferWebProxy("127.0.0.1");
			files.Scheme = LoginScheme.HTTPS;
			files.Login("operator", "Stand-in#1");
			string text = Convert.ToBase64String(content), session = Guid.NewGuid().ToString("N");
			// Pieces are 30000 characters. For 40000 bytes the base64 text is 53336 characters, so
			// piece 0 holds 30000 and piece 1 holds 23336.
			for (int piece = 0; piece * 30000 < text.Length; piece++)
				files.PostFile("SITE:NAE1", "/opt/transfer.bin", piece, text.Substring(piece * 30000, Math.Min(30000, text.Length - piece * 30000)), session);
			files.FinalizeFile("SITE:NAE1", "/opt/transfer.bin", session);

			var info = files.GetFileInfoAndPieces("SITE:NAE1", "/opt/transfer.bin", session);
			// Reading uses the piece count the service reports, not 30000, so the pieces may be
			// cut differently; joined, they still give the same base64 text.
			var read = string.Concat(Enumerable.Range(0, (int)info.iPieces).Select(piece => files.GetFile("SITE:NAE1", "/opt/transfer.bin", piece, session)));
			files.DoneWithTempFile("SITE:NAE1", "/opt/transfer.bin", false, false, session);
			return Convert.FromBase64String(read);
		}

		public string RefusedLogin()
		{
			// A refused login surfaces as SoapException, and its message is returned for a
			// case-insensitive match. Null comes back only if the login succeeds.
			try { LoggedIn("wrong"); return null; }
			catch (SoapException e) { return e.Message; }
		}
	}
}
