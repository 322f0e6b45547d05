using System;
using System.Xml.Linq;
using SolreTra.ToolInterface;
using Xunit;

/// <summary>071's scripting API against the controller stand-in, called through its COM interface as scripts do.</summary>
[Collection("stand-in")]
public class ScriptingTests
{
	readonly Script script;

	public ScriptingTests(StandIn standIn) { script = standIn.Client<Script>(); }

	[Fact]
	public void ArchivesAreListedAndAnUpgradeIsStarted()
	{
		Assert.True(script.Connect("Stand-in#1"));
		Assert.Null(Archive(script.Call(api => api.RetrieveArchiveNames())).Attribute("operation"));

		Assert.Equal("0", XElement.Parse(script.Call(api => api.UpgradeArchive("SITE", true))).Value);
		Assert.Equal("UpgradeArchive(True)", (string)Archive(script.Call(api => api.RetrieveArchiveNames())).Attribute("operation"));
		Assert.Equal("1023", XElement.Parse(script.Call(api => api.UpgradeArchive("SITE", false))).Value);
	}

	[Fact]
	public void ConnectWithAWrongPasswordFails()
	{
		Assert.False(script.Connect("wrong"));
	}

	static XElement Archive(string names) => XElement.Parse(names).Element("archive");

	/// <summary>A script in the clients' domain, holding one SctApi as a COM client does.</summary>
	public class Script : MarshalByRefObject
	{
		readonly ISctComApiInterface api = new SctApi();

		public bool Connect(string password) => api.Connect("operator", password, 30);

		public string Call(Func<ISctComApiInterface, string> call) => call(api);
	}
}
