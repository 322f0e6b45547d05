using System;
using System.IO;
using System.Xml.Linq;
using ControllerStandIn;
using Xunit;

/// <summary>The controller stand-in on free 127.0.0.1 ports (HTTPS and HTTP, one device table), and an
/// application domain for the clients whose app.config has SiteDirectorPort, SecurePort and
/// NonSecurePort pointing at it (the clients read those settings once per domain).</summary>
public sealed class StandIn : IDisposable
{
	readonly ControllerServer https, http;
	readonly AppDomain clients;
	readonly string config;

	public StandIn()
	{
		var folder = AppDomain.CurrentDomain.BaseDirectory;
		var table = DeviceTable.Load(XElement.Load(Path.Combine(folder, "devices.xml")));
		https = new ControllerServer(table, 0, StandInCertificate.LoadOrCreate(Path.Combine(Path.GetTempPath(), "controller-stand-in-tests.pfx")));
		http = new ControllerServer(table, 0);
		config = Path.Combine(Path.GetTempPath(), "stand-in-clients-" + Guid.NewGuid().ToString("N") + ".config");
		new XElement("configuration", new XElement("appSettings",
			new XElement("add", new XAttribute("key", "SiteDirectorPort"), new XAttribute("value", https.Port)),
			new XElement("add", new XAttribute("key", "SecurePort"), new XAttribute("value", https.Port)),
			new XElement("add", new XAttribute("key", "NonSecurePort"), new XAttribute("value", http.Port)))).Save(config);
		clients = AppDomain.CreateDomain("clients", null, new AppDomainSetup { ApplicationBase = folder, ConfigurationFile = config });
		// Under Mono a second domain loses its appSettings once a SOAP proxy is made: read them first.
		clients.DoCallBack(ReadSettings);
	}

	static void ReadSettings() => GC.KeepAlive(SolreTra.Garvevex.UrlSettings.Instance);

	/// <summary>Makes a <typeparamref name="T"/> in the clients' domain.</summary>
	public T Client<T>() where T : MarshalByRefObject =>
		(T)clients.CreateInstanceAndUnwrap(typeof(T).Assembly.FullName, typeof(T).FullName);

	public void Dispose()
	{
		AppDomain.Unload(clients);
		https.Dispose();
		http.Dispose();
		File.Delete(config);
	}
}

[CollectionDefinition("stand-in")]
public class StandInCollection : ICollectionFixture<StandIn> { }
